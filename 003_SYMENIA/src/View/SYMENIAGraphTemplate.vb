Imports SYMENIA.CalroTec.Algorithms

Namespace View

    ''' <summary>
    ''' Settings for one chart template. Preset keys fill standard layouts through
    ''' CreateOneGraphTemplate, and is2D answers from the same keys, so a new preset key needs a
    ''' case in both switches.
    ''' </summary>
    <Serializable()> Public Class SYMENIAGraphTemplate
        Inherits TemplateBase

#Region "---- graph definitions ---------------------------------------------------------"

        ''' <summary>
        ''' Members take consecutive values from 0. Adding one anywhere but the end renumbers those
        ''' after it for anything that holds the numeric value.
        ''' </summary>
        <Serializable()> Public Enum GRAPH_TYPE
            ''' <summary>
            ''' When is2D answers for a custom key, only LINES_3D, SURFACE, SURFACE_STRIPS and
            ''' CONTOUR_3D count as 3D, and every other member counts as 2D. The presets use only
            ''' LINES_2D, SURFACE_STRIPS, CONTOUR_2D, CONTOUR_3D, SCATTER_DATA, BAR_2D, TORNADO and
            ''' STAGE_DATA.
            ''' </summary>
            SCATTER_DATA = 0
            BAR_2D
            TORNADO
            REGIONS_2D
            LINES_2D
            LINES_3D
            SURFACE
            SURFACE_STRIPS
            CONTOUR_2D
            CONTOUR_3D
            ''' <summary>
            ''' CreateStageDataTemplate sets this type, which is the preset for key 384.
            ''' </summary>
            STAGE_DATA
        End Enum

        ''' <summary>
        ''' One value is stored per series label in _seriesLabelLocations, which AddSeriesLabel
        ''' fills together with the label text and its visibility flag. HEAD is 0, so a variable of
        ''' this type that was never assigned means HEAD.
        ''' </summary>
        <Serializable()> Public Enum SERIES_LABEL_LOCATION
            HEAD = 0
            TAIL
            MIDDLE
        End Enum

        ''' <summary>
        ''' AddSeriesDefinition puts one entry per series into _seriesDisplayType. The presets that
        ''' define series use LINE for the curve entries and POINTS for their last entry.
        ''' </summary>
        <Serializable()> Public Enum SERIES_DISPLAY_TYPE
            LINE = 0
            POINTS
            LINE_AND_POINTS
            BAR
            POLYGON
        End Enum

        ''' <summary>
        ''' The members take the values 0 to 4 in the order listed, and DEFAULT_LABELFORMAT picks
        ''' NUMBER, which is 1.
        ''' </summary>
        <Serializable()> Public Enum LABEL_FORMAT
            AUTO = 0 'automatically adjust
            NUMBER
            SCIENTIFIC
            AUTONUMBER      '0,1,2,3,...
            REFERENCEDATE   '1/1/2012,2/1/2012,3/1/2012...
        End Enum

        ''' <summary>
        ''' GetLineColor maps each member. CONTOUR_COLOR uses the series index as the colour value,
        ''' CONTOUR_COLOR_3D uses a value from the chart data, and LINE_TEMPLATE_SETTING uses the
        ''' colour of the series' line template. A member that GetLineColor does not handle leaves
        ''' the series black.
        ''' </summary>
        <Serializable()> Public Enum SERIES_COLOR_SOURCE
            ''' <summary>
            ''' Because it is 0, this is the value a SERIES_COLOR_SOURCE variable holds before it is
            ''' assigned. GetLineColor resolves it through the view template's line templates, using
            ''' the series' entry in seriesLineTemplates as the key. It falls back to black when the
            ''' view template or its arrow-head collection is Nothing.
            ''' </summary>
            LINE_TEMPLATE_SETTING = 0
            CONTOUR_COLOR
            CONTOUR_COLOR_3D
            ''' <summary>
            ''' GetLineColor maps each FORCE_ member to one fixed System.Drawing named colour. These
            ''' members need no colour map, no chart data and no view template.
            ''' </summary>
            FORCE_BLACK
            FORCE_BLUE
            FORCE_BROWN
            FORCE_DARK_BLUE
            FORCE_DARK_GOLDENROD
            FORCE_DARK_KHAKI
            FORCE_DARK_RED
            FORCE_GREEN
            FORCE_MIDNIGHT_BLUE
            FORCE_ORANGE
            FORCE_RED
            FORCE_TAN
            ''' <summary>
            ''' Drawn as Color.LimeGreen, not Color.Lime.
            ''' </summary>
            FORCE_LIME
        End Enum

        ''' <summary>
        ''' The field initializer and Clear both use this value, so a template built with the
        ''' parameterless constructor and one reset by Clear start with the same graph type.
        ''' </summary>
        Private Const DEFAULT_GRAPHTYPE As GRAPH_TYPE = GRAPH_TYPE.LINES_2D
        ''' <summary>
        ''' The template numbers here and below are integer identifiers of other templates. This
        ''' class only stores, copies and compares them. The one exception is the series line
        ''' templates, which GetLineColor looks up by key.
        ''' </summary>
        Private Const DEFAULT_LEGENDTEMPLATE As Integer = 280
        Private Const DEFAULT_SERIESLABELTEMPLATE As Integer = 181
        Private Const DEFAULT_LOG As Boolean = False


#End Region

#Region "---- x-axis definitions --------------------------------------------------------"

#End Region

#Region "---- data label definitions -----------------------------------------------------"

        Private Const DEFAULT_DATALABEL As Boolean = False
        ''' <summary>
        ''' With 10, GetDataLabelIndexList labels at most 10 points of a series. A 100-point series
        ''' gets a step of 10 and the indices 0, 10, 20 and so on up to 90. A 7-point series gets
        ''' all seven indices, 0 to 6.
        ''' </summary>
        Private Const DEFAULT_DATALABELNUM As Integer = 10
#End Region

#Region "---- scaling definitions -------------------------------------------------------"
        Private Const DEFAULT_AUTOMATIC As Boolean = True
        Private Const DEFAULT_MIN As Double = 0
        Private Const DEFAULT_MAX As Double = 1
#End Region

#Region "---- axis definitions ----------------------------------------------------------"


        Private Const DEFAULT_SHOWLEGEND As Boolean = True
        ''' <summary>
        ''' Clear restores these three axis templates, and several presets assign them again after
        ''' Clear. They keep these values unless a preset or constructor replaces them. The presets
        ''' with a logarithmic X axis use 153 for X instead of 156.
        ''' </summary>
        Private Const DEFAULT_AXISXTEMPLATE As Integer = 156
        Private Const DEFAULT_AXISYTEMPLATE As Integer = 155
        Private Const DEFAULT_AXISZTEMPLATE As Integer = 154
        ''' <summary>
        ''' Clear restores both extra-axis templates. EnableExtraAxisX and EnableExtraAxisY are
        ''' separate switches, both False after Clear, and enableExtraAxis is True when either one
        ''' is set.
        ''' </summary>
        Private Const DEFAULT_EXTRAAXISXTEMPLATE As Integer = 149  'extra axis on right or top
        Private Const DEFAULT_EXTRAAXISYTEMPLATE As Integer = 148  'extra axis on right or top
        Private Const DEFAULT_ENABLEEXTRAAXIS As Boolean = False
        ''' <summary>
        ''' Clear resets the two data indices to 0 and 1, so by default they point at different
        ''' entries. No preset changes them.
        ''' </summary>
        Private Const DEFAULT_ORIGINALAXISDATAINDEX As Integer = 0
        Private Const DEFAULT_EXTRAAXISDATAINDEX As Integer = 1
        Private Const DEFAULT_SHOWGRID As Boolean = True
        Private Const DEFAULT_SHOWMINORGRID As Boolean = False
        ''' <summary>
        ''' The members take the implicit values 0, 1 and 2. The value is held in _baseAxis, which
        ''' Clear resets to X.
        ''' </summary>
        <Serializable()> Public Enum AXIS_BASE_3D
            X  'The "bottom" axis for 3D graphs will be the x-axis (default)
            Y  'The "bottom" axis for 3D graphs will be the y-axis
            Z  'The "bottom" axis for 3D graphs will be the z-axis
        End Enum

#End Region

#Region "---- text and label definitions ------------------------------------------------"
        ''' <summary>
        ''' Clear puts this title back for every preset. The constructors that take aTitle assign
        ''' their title after the preset, and CreateVWC3DTemplate replaces it with a title of its
        ''' own.
        ''' </summary>
        Private Const DEFAULT_TITLE As String = "Graph 1"
        Private Const DEFAULT_FOOTNOTE As String = "Note: "

        Private Const DEFAULT_LABELX As String = "X"
        ''' <summary>
        ''' The default Y label ends with a space. The = operator compares labels exactly, so a
        ''' template whose Y label is "Y" without the space is not equal to a fresh one.
        ''' </summary>
        Private Const DEFAULT_LABELY As String = "Y "
        Private Const DEFAULT_LABELZ As String = "Z"
        ''' <summary>
        ''' Because the default units are empty, a SetLabelAndUnitsX or SetLabelAndUnitsY call that
        ''' passes no units also empties the unit category of that axis.
        ''' </summary>
        Private Const DEFAULT_UNITSX As String = ""
        Private Const DEFAULT_UNITSY As String = ""
        Private Const DEFAULT_UNITSZ As String = ""
        Private Const DEFAULT_FOOTNOTETEMPLATE As Integer = 138
        Private Const DEFAULT_LABELTEMPLATE As Integer = 170
        Private Const DEFAULT_TITLETEMPLATE As Integer = 166

#End Region

#Region "---- grid definitions ----------------------------------------------------------"
        ''' <summary>
        ''' This one grid template serves all six major and minor grid line fields, both in the
        ''' field initializers and in Clear.
        ''' </summary>
        Private Const DEFAULT_GRIDTEMPLATE As Integer = 172

#End Region

#Region "---- scale labels --------------------------------------------------------------"

        Private Const DEFAULT_LABELDECIMALS As Integer = 1
        Private Const DEFAULT_LABELFORMAT As LABEL_FORMAT = LABEL_FORMAT.NUMBER

#End Region

#Region "---- contour definitions -------------------------------------------------------"
        Private Const DEFAULT_SCALE As Double = 1.0
#End Region

#Region "---- breakthrough definitions --------------------------------------------------"

#End Region

#Region "---- 3D graphs for VWC ---------------------------------------------------------"
        ''' <summary>
        ''' Clear turns rainbow colouring on, and the two contour presets turn it off again.
        ''' </summary>
        Private Const DEFAULT_ISRAINBOW As Boolean = True
        Private Const DEFAULT_NUMCONTOURS As Integer = 0
        Private Const DEFAULT_CONTOURCOLOR As SVSFEModels.GeneralDEF.COLOR_SCHEME = SVSFEModels.GeneralDEF.COLOR_SCHEME.DEFAULT
        Private Const DEFAULT_USECOLORBANDS As Boolean = True
        Private Const DEFAULT_OVERRIDECONTOURLINECOLOR As Boolean = False
        ''' <summary>
        ''' After Clear, both the contour count and the contour-number override are zero, and no
        ''' preset changes either of them.
        ''' </summary>
        Private Const DEFAULT_OVERRIDECONTOURNUM As Integer = 0
        Private Const DEFAULT_AXISBASE As AXIS_BASE_3D = AXIS_BASE_3D.X
#End Region

#Region "----definitions ----------------------------------------------------------"


#End Region


        ''' <summary>
        ''' For custom keys, is2D decides from this field. For preset keys is2D ignores it, so a
        ''' constructor that overrides the type of a preset does not change what is2D answers.
        ''' </summary>
        Private _graphType As GRAPH_TYPE = DEFAULT_GRAPHTYPE

        'legend template
        Private _legendTemplate As Integer = DEFAULT_LEGENDTEMPLATE
        ''' <summary>
        ''' MemberCopy copies this list into a new list. Every other list is shared with the source
        ''' after MemberCopy.
        ''' </summary>
        Private _legendLabels As New List(Of String)
        'series labels

        'line template and points template
        Private _seriesLabelLocations As New List(Of SERIES_LABEL_LOCATION)
        ''' <summary>
        ''' Kept parallel with _seriesLabelLocations and _seriesLabelVisibles through
        ''' AddSeriesLabel.
        ''' </summary>
        Private _seriesLabels As New List(Of String)
        ''' <summary>
        ''' AddSeriesLabel stores True here unless the caller passes False.
        ''' </summary>
        Private _seriesLabelVisibles As New List(Of Boolean)
        Private _seriesLabelTemplate As Integer = DEFAULT_SERIESLABELTEMPLATE
        ''' <summary>
        ''' Per-series lists kept the same length by AddSeriesDefinition; index i in each belongs to
        ''' the same series.
        ''' </summary>
        Private _seriesLineTemplates As New List(Of Integer)
        Private _seriesPointTemplates As New List(Of Integer)
        Private _seriesDisplayType As New List(Of SERIES_DISPLAY_TYPE)
        ''' <summary>
        ''' GetLineColor checks the series index against this list's Count. An index at or beyond
        ''' that count is drawn black, whatever the other lists hold.
        ''' </summary>
        Private _seriesColorSource As New List(Of SERIES_COLOR_SOURCE)

        'log
        Private _logX As Boolean = False
        Private _logY As Boolean = False
        Private _logZ As Boolean = False

        ''' <summary>
        ''' For report keys, Validate sets all three automatic flags back to True, whatever a preset
        ''' or caller set before.
        ''' </summary>
        Private _AutomaticX As Boolean = True
        Private _AutomaticY As Boolean = True
        Private _AutomaticZ As Boolean = True
        Private _AutoAspectRatio As Boolean = True
        Private _boundingBoxIncludeInvisible As Boolean = False
        ''' <summary>
        ''' Clear resets every range to 0 to 1, and Validate does the same for report keys. Nothing
        ''' here checks that a minimum lies below its maximum, or that a log axis has a minimum
        ''' above zero.
        ''' </summary>
        Private _MinX As Double = 0
        Private _MinY As Double = 0
        Private _MinZ As Double = 0
        Private _MaxX As Double = 1
        Private _MaxY As Double = 1
        Private _MaxZ As Double = 1

        Private _AxisXTemplate As Integer = DEFAULT_AXISXTEMPLATE
        Private _AxisYTemplate As Integer = DEFAULT_AXISYTEMPLATE
        Private _AxisZTemplate As Integer = DEFAULT_AXISZTEMPLATE
        ''' <summary>
        ''' Clear turns the legend and the major grids on and the minor grids off. Create2DTemplate,
        ''' Create3DTemplate and CreateContour2DTemplate then turn the legend and every grid off.
        ''' </summary>
        Private _showLegendDefault As Boolean = True
        Private _showXGridDefault As Boolean = True
        Private _showXMinorGridDefault As Boolean = False
        Private _showYGridDefault As Boolean = True
        Private _showYMinorGridDefault As Boolean = False
        Private _showZGridDefault As Boolean = True
        Private _showZMinorGridDefault As Boolean = False
        ''' <summary>
        ''' AddSeriesDefinition does not append to this list, so its length does not follow the
        ''' number of series. Clear and ClearSeries empty it.
        ''' </summary>
        Private _showSeriesDataLabels As New List(Of Boolean)  'data point labels
        ''' <summary>
        ''' The largest number of data labels GetDataLabelIndexList places on one series.
        ''' </summary>
        Private _DataLabelNum As Integer = DEFAULT_DATALABELNUM
        Private _Title As String = DEFAULT_TITLE
        Private _TitleTemplate As Integer = DEFAULT_TITLETEMPLATE
        Private _LabelTemplate As Integer = DEFAULT_LABELTEMPLATE

        'footnote for each graph
        Private _FootNote As String = DEFAULT_FOOTNOTE
        Private _FootNoteTemplate As Integer = DEFAULT_FOOTNOTETEMPLATE

        ''' <summary>
        ''' Presets that call neither SetLabelAndUnitsX nor SetLabelAndUnitsY keep the Clear
        ''' defaults "X" and "Y " as axis labels.
        ''' </summary>
        Private _LabelX As String = DEFAULT_LABELX
        Private _LabelY As String = DEFAULT_LABELY
        Private _LabelZ As String = DEFAULT_LABELZ
        Private _unitsX As String = DEFAULT_UNITSX
        Private _unitsY As String = DEFAULT_UNITSY
        Private _unitsZ As String = DEFAULT_UNITSZ

        Private _XMajorGridLineTemplate As Integer = DEFAULT_GRIDTEMPLATE
        Private _YMajorGridLineTemplate As Integer = DEFAULT_GRIDTEMPLATE
        Private _ZMajorGridLineTemplate As Integer = DEFAULT_GRIDTEMPLATE
        Private _XMinorGridLineTemplate As Integer = DEFAULT_GRIDTEMPLATE
        Private _YMinorGridLineTemplate As Integer = DEFAULT_GRIDTEMPLATE
        Private _ZMinorGridLineTemplate As Integer = DEFAULT_GRIDTEMPLATE
        Private _extraAxisXTemplate As Integer = DEFAULT_EXTRAAXISXTEMPLATE
        Private _extraAxisYTemplate As Integer = DEFAULT_EXTRAAXISYTEMPLATE

        ''' <summary>
        ''' enableExtraAxis returns True when either of these flags is set.
        ''' </summary>
        Private _enableExtraAxisX As Boolean = False
        Private _enableExtraAxisY As Boolean = False
        Private _originalAxisDataIndex As Integer = DEFAULT_ORIGINALAXISDATAINDEX
        Private _extraAxisDataIndex As Integer = DEFAULT_EXTRAAXISDATAINDEX

        ''' <summary>
        ''' Clear and ClearSeries both reset the three scales to 1.0.
        ''' </summary>
        Private _xScale As Double = 1.0
        Private _yScale As Double = 1.0
        Private _zScale As Double = 1.0

        'allow the default sitution where scale remains same as model - always one (1.0)
        Private _xUnitCategory As String = ""
        Private _yUnitCategory As String = ""
        Private _zUnitCategory As String = ""

        ''' <summary>
        ''' Free text that this class only stores, copies and compares. Clear leaves it as it is,
        ''' and ClearSeries empties it.
        ''' </summary>
        Private _ExtraParameterInfo As String = "" '"::xs1:3.27:sy:6.78"
        Private _isRainbow As Boolean = DEFAULT_ISRAINBOW
        Private _numContours As Integer = DEFAULT_NUMCONTOURS
        Private _contourColorScheme As SVSFEModels.GeneralDEF.COLOR_SCHEME = DEFAULT_CONTOURCOLOR
        Private _useColorbands As Boolean = DEFAULT_USECOLORBANDS
        Private _overrideContourLineColor As Boolean = DEFAULT_OVERRIDECONTOURLINECOLOR
        Private _overrideContourNumber As Integer = DEFAULT_OVERRIDECONTOURNUM
        ''' <summary>
        ''' Drawing.Color is a structure, so the field holds its own copy of the colour. Clear puts
        ''' Yellow back.
        ''' </summary>
        Private _overrideColor As Drawing.Color = Drawing.Color.Yellow
        ''' <summary>
        ''' Also set to Nothing by Clear, and therefore by every preset.
        ''' </summary>
        Private _theColorMap As SYMENIAUtilities.SYMENIAColorMap = Nothing
        Private _baseAxis As AXIS_BASE_3D = DEFAULT_AXISBASE

        ''' <summary>
        ''' Runs no preset, so the fields keep their initializer values. XML serialization needs a
        ''' parameterless constructor.
        ''' </summary>
        Public Sub New()

        End Sub
        'constructors
        Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal graphKey As Integer)
            ' CreateOneGraphTemplate picks the preset from Key, not from its argument. The preset
            ' chosen therefore depends on the base constructor having already stored graphKey in
            ' Key.
            MyBase.New(product, graphKey)
            ' With graphKey -1 no preset runs, and every field keeps its initializer value, as
            ' with the parameterless constructor. For a key that has no preset case, the fields
            ' also keep their initializers and only Key is assigned.
            CreateOneGraphTemplate(graphKey)
        End Sub
        Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal graphKey As Integer, ByVal aName As String)
            MyBase.New(product, graphKey, aName)
            ' This follows the same preset path as the two-argument constructor. aName goes only
            ' to the base constructor.
            CreateOneGraphTemplate(graphKey)
        End Sub
        Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal graphKey As Integer, ByVal aName As String, ByVal aGraphType As GRAPH_TYPE)
            MyBase.New(product, graphKey, aName)
            CreateOneGraphTemplate(graphKey)
            ' Set after the preset so the given graph type overrides the preset's type.
            _graphType = aGraphType
        End Sub
        ''' <summary>
        ''' Example: key 399 with graph type SURFACE and title "Run A" first builds the 2D preset,
        ''' which gives LINES_2D and "Graph 1", and then replaces both. GraphType ends as SURFACE,
        ''' but is2D still answers True because it reads the key.
        ''' </summary>
        Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(),
                       ByVal graphKey As Integer,
                       ByVal aName As String,
                       ByVal aGraphType As GRAPH_TYPE,
                       ByVal aTitle As String)
            MyBase.New(product, graphKey, aName)
            CreateOneGraphTemplate(graphKey)
            _graphType = aGraphType
            ' Type and title are set after the preset, because the preset's Clear would otherwise
            ' reset them.
            _Title = aTitle
        End Sub
        Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(),
                       ByVal graphKey As Integer,
                       ByVal aName As String,
                       ByVal aGraphType As GRAPH_TYPE,
                       ByVal aTitle As String,
                       ByVal anAxisXTemplate As Integer,
                       ByVal anAxisYTemplate As Integer)
            MyBase.New(product, graphKey, aName)
            CreateOneGraphTemplate(graphKey)
            _graphType = aGraphType
            _Title = aTitle
            _AxisXTemplate = anAxisXTemplate
            ' The axis templates given here override those set by the preset.
            _AxisYTemplate = anAxisYTemplate
        End Sub
        Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(),
                       ByVal graphKey As Integer,
                       ByVal aName As String,
                       ByVal aGraphType As GRAPH_TYPE,
                       ByVal aTitle As String,
                       ByVal anAxisXTemplate As Integer,
                       ByVal anAxisYTemplate As Integer,
                       ByVal anAxisZTemplate As Integer)
            MyBase.New(product, graphKey, aName)
            CreateOneGraphTemplate(graphKey)
            _graphType = aGraphType
            _Title = aTitle
            _AxisXTemplate = anAxisXTemplate
            _AxisYTemplate = anAxisYTemplate
            ' The Z axis template given here overrides the preset's value as well.
            _AxisZTemplate = anAxisZTemplate
        End Sub
        ''' <summary>
        ''' Copies s through MemberCopy, so the series lists are shared with s, not copied.
        ''' </summary>
        Public Sub New(ByVal s As SYMENIAGraphTemplate)
            ' The base class's parameterless constructor runs before this line, so every field
            ' holds its initializer value until MemberCopy overwrites it.
            MemberCopy(s)
        End Sub
        Public Sub New(ByVal graphKey As Integer, ByVal s As SYMENIAGraphTemplate)
            MemberCopy(s)
            ' Set after MemberCopy so the copied key is replaced.
            Key = graphKey
        End Sub
        ''' <summary>
        ''' Name is also replaced after the copy. The new template differs from s in key and name,
        ''' but it still shares the series lists with s.
        ''' </summary>
        Public Sub New(ByVal graphKey As Integer, ByVal aName As String, ByVal s As SYMENIAGraphTemplate)
            MemberCopy(s)
            Key = graphKey
            Name = aName
        End Sub
        ''' <summary>
        ''' Resets to defaults and sets Key to -1. It leaves the unit categories, ExtraParameterInfo
        ''' and BoundingBoxIncludeInvisible as they are. Lists are emptied in place, so a series
        ''' list shared through MemberCopy is emptied in the other template as well.
        ''' </summary>
        Public Sub Clear()
            ' A direct call to Clear leaves Key at -1, so a later ClearSeries rebuilds no preset.
            ' Only the CreateOneGraphTemplate path restores the key afterwards.
            Key = -1
            _graphType = DEFAULT_GRAPHTYPE
            _legendTemplate = DEFAULT_LEGENDTEMPLATE
            _legendLabels.Clear()
            _seriesLabelLocations.Clear()
            _seriesLabels.Clear()
            _seriesLabelVisibles.Clear()
            _seriesLabelTemplate = DEFAULT_SERIESLABELTEMPLATE
            _seriesLineTemplates.Clear()
            _seriesPointTemplates.Clear()
            _seriesDisplayType.Clear()
            _seriesColorSource.Clear()
            _logX = False
            _logY = False
            _logZ = False
            _AutomaticX = True
            _AutomaticY = True
            _AutomaticZ = True
            _AutoAspectRatio = True
            _MinX = 0
            _MinY = 0
            _MinZ = 0
            _MaxX = 1
            _MaxY = 1
            _MaxZ = 1
            _showLegendDefault = True
            _AxisXTemplate = DEFAULT_AXISXTEMPLATE
            _AxisYTemplate = DEFAULT_AXISYTEMPLATE
            _AxisZTemplate = DEFAULT_AXISZTEMPLATE
            _showXGridDefault = True
            _showXMinorGridDefault = False
            _showYGridDefault = True
            _showYMinorGridDefault = False
            _showZGridDefault = True
            _showZMinorGridDefault = False
            _showSeriesDataLabels.Clear()
            _DataLabelNum = DEFAULT_DATALABELNUM
            ' Clear resets the title and footnote, so a preset that sets neither shows "Graph 1"
            ' and "Note: ".
            _Title = DEFAULT_TITLE
            _TitleTemplate = DEFAULT_TITLETEMPLATE
            _LabelTemplate = DEFAULT_LABELTEMPLATE
            _FootNote = DEFAULT_FOOTNOTE
            _FootNoteTemplate = DEFAULT_FOOTNOTETEMPLATE
            _LabelX = DEFAULT_LABELX
            _LabelY = DEFAULT_LABELY
            _LabelZ = DEFAULT_LABELZ
            _unitsX = DEFAULT_UNITSX
            _unitsY = DEFAULT_UNITSY
            _unitsZ = DEFAULT_UNITSZ
            _XMajorGridLineTemplate = DEFAULT_GRIDTEMPLATE
            _YMajorGridLineTemplate = DEFAULT_GRIDTEMPLATE
            _ZMajorGridLineTemplate = DEFAULT_GRIDTEMPLATE
            _XMinorGridLineTemplate = DEFAULT_GRIDTEMPLATE
            _YMinorGridLineTemplate = DEFAULT_GRIDTEMPLATE
            _ZMinorGridLineTemplate = DEFAULT_GRIDTEMPLATE
            _extraAxisXTemplate = DEFAULT_EXTRAAXISXTEMPLATE
            _extraAxisYTemplate = DEFAULT_EXTRAAXISYTEMPLATE
            _enableExtraAxisX = DEFAULT_ENABLEEXTRAAXIS
            _enableExtraAxisY = DEFAULT_ENABLEEXTRAAXIS
            _originalAxisDataIndex = DEFAULT_ORIGINALAXISDATAINDEX
            _extraAxisDataIndex = DEFAULT_EXTRAAXISDATAINDEX
            _xScale = 1.0
            _yScale = 1.0
            _zScale = 1.0
            ' Rainbow colouring, colour bands and the default colour scheme come back here, and
            ' the override colour returns to Yellow.
            _isRainbow = DEFAULT_ISRAINBOW
            _numContours = DEFAULT_NUMCONTOURS
            _contourColorScheme = DEFAULT_CONTOURCOLOR
            _useColorbands = DEFAULT_USECOLORBANDS
            _overrideContourLineColor = DEFAULT_OVERRIDECONTOURLINECOLOR
            _overrideContourNumber = DEFAULT_OVERRIDECONTOURNUM
            _overrideColor = Drawing.Color.Yellow
            ' ClearSeries rebuilds the preset, and the preset runs Clear. A map built before
            ' ClearSeries is therefore dropped as well, and must be built again with
            ' SetContourColorMap.
            _theColorMap = Nothing
            _baseAxis = DEFAULT_AXISBASE
        End Sub

        ''' <summary>
        ''' Rebuilds the preset of the current key, then empties every per-series list, including
        ''' any series the preset just added. It also resets the scales, unit categories and
        ''' ExtraParameterInfo, which Clear does not touch. With Key = -1 only the series data and
        ''' those fields are reset.
        ''' </summary>
        Public Sub ClearSeries()
            ' The preset runs Clear, so the title, ranges, templates, colours and colour map all
            ' return to the preset's values, not only the series. Any edits made after
            ' construction are lost. When Key is -1 this call does nothing.
            CreateOneGraphTemplate(Key)
            _seriesLabelLocations.Clear()
            _seriesLabels.Clear()
            _seriesLabelVisibles.Clear()
            _seriesLineTemplates.Clear()
            _seriesPointTemplates.Clear()
            _seriesDisplayType.Clear()
            _seriesColorSource.Clear()
            _showSeriesDataLabels.Clear()
            _xScale = 1.0
            _yScale = 1.0
            _zScale = 1.0
            _xUnitCategory = ""
            _yUnitCategory = ""
            _zUnitCategory = ""
            _ExtraParameterInfo = ""
        End Sub
        ''' <summary>
        ''' Appends to the three label lists together, so label i has its location and visibility at
        ''' index i.
        ''' </summary>
        Public Sub AddSeriesLabel(ByVal label As String, ByVal labelLocation As SERIES_LABEL_LOCATION,
                                  Optional ByVal visible As Boolean = True)
            ' No length check is made. If one of the three lists was replaced through its property
            ' with a list of another length, later labels no longer line up by index.
            _seriesLabels.Add(label)
            _seriesLabelLocations.Add(labelLocation)
            _seriesLabelVisibles.Add(visible)
        End Sub
        ''' <summary>
        ''' Setting the type runs no preset. is2D reads this value only for custom keys.
        ''' </summary>
        Public Property GraphType() As GRAPH_TYPE
            Get
                Return _graphType
            End Get
            Set(ByVal value As GRAPH_TYPE)
                _graphType = value
            End Set
        End Property
        Public Property legendTemplate() As Integer
            Get
                Return _legendTemplate
            End Get
            Set(ByVal value As Integer)
                _legendTemplate = value
            End Set
        End Property
        ''' <summary>
        ''' Each list property returns and accepts the list object itself, not a copy. Adding to the
        ''' returned list changes this template. Assigning Nothing makes later Add calls on that
        ''' list throw NullReferenceException.
        ''' </summary>
        Public Property legendLabels() As List(Of String)
            Get
                Return _legendLabels
            End Get
            Set(ByVal value As List(Of String))
                _legendLabels = value
            End Set
        End Property
        Public Property seriesLabelLocations() As List(Of SERIES_LABEL_LOCATION)
            Get
                Return _seriesLabelLocations
            End Get
            Set(ByVal value As List(Of SERIES_LABEL_LOCATION))
                _seriesLabelLocations = value
            End Set
        End Property
        Public Property seriesLabels() As List(Of String)
            Get
                Return _seriesLabels
            End Get
            Set(ByVal value As List(Of String))
                _seriesLabels = value
            End Set
        End Property
        Public Property seriesLabelVisibles() As List(Of Boolean)
            Get
                Return _seriesLabelVisibles
            End Get
            Set(ByVal value As List(Of Boolean))
                _seriesLabelVisibles = value
            End Set
        End Property
        Public Property seriesLabelTemplate() As Integer
            Get
                Return _seriesLabelTemplate
            End Get
            Set(ByVal value As Integer)
                _seriesLabelTemplate = value
            End Set
        End Property
        ''' <summary>
        ''' GetLineColor reads this list at indices checked only against seriesColorSource. A
        ''' shorter replacement list here breaks the pairing that AddSeriesDefinition keeps between
        ''' the two lists.
        ''' </summary>
        Public Property seriesLineTemplates() As List(Of Integer)
            Get
                Return _seriesLineTemplates
            End Get
            Set(ByVal value As List(Of Integer))
                _seriesLineTemplates = value
            End Set
        End Property
        Public Property seriesPointTemplates() As List(Of Integer)
            Get
                Return _seriesPointTemplates
            End Get
            Set(ByVal value As List(Of Integer))
                _seriesPointTemplates = value
            End Set
        End Property
        Public Property seriesDisplayType() As List(Of SERIES_DISPLAY_TYPE)
            Get
                Return _seriesDisplayType
            End Get
            Set(ByVal value As List(Of SERIES_DISPLAY_TYPE))
                _seriesDisplayType = value
            End Set
        End Property
        Public Property seriesColorSource() As List(Of SERIES_COLOR_SOURCE)
            Get
                Return _seriesColorSource
            End Get
            Set(ByVal value As List(Of SERIES_COLOR_SOURCE))
                _seriesColorSource = value
            End Set
        End Property
        ''' <summary>
        ''' The presets that turn this on also give MinX a positive value, either 0.001 or 0.0001.
        ''' </summary>
        Public Property logX() As Boolean
            Get
                Return _logX
            End Get
            Set(ByVal value As Boolean)
                _logX = value
            End Set
        End Property
        ''' <summary>
        ''' The presets that turn this on set MinY to 0.001 or 0.0001.
        ''' </summary>
        Public Property logY() As Boolean
            Get
                Return _logY
            End Get
            Set(ByVal value As Boolean)
                _logY = value
            End Set
        End Property
        Public Property logZ() As Boolean
            Get
                Return _logZ
            End Get
            Set(ByVal value As Boolean)
                _logZ = value
            End Set
        End Property
        Public Property AutomaticX() As Boolean
            Get
                Return _AutomaticX
            End Get
            Set(ByVal value As Boolean)
                _AutomaticX = value
            End Set
        End Property
        Public Property AutomaticY() As Boolean
            Get
                Return _AutomaticY
            End Get
            Set(ByVal value As Boolean)
                _AutomaticY = value
            End Set
        End Property
        Public Property AutomaticZ() As Boolean
            Get
                Return _AutomaticZ
            End Get
            Set(ByVal value As Boolean)
                _AutomaticZ = value
            End Set
        End Property
        Public Property AutoAspectRatio() As Boolean
            Get
                Return _AutoAspectRatio
            End Get
            Set(ByVal value As Boolean)
                _AutoAspectRatio = value
            End Set
        End Property
        ''' <summary>
        ''' ClearSeries leaves this flag alone too, since neither ClearSeries nor the preset it
        ''' rebuilds assigns it. MemberCopy and the = operator read it through the field on both
        ''' sides.
        ''' </summary>
        Public Property BoundingBoxIncludeInvisible() As Boolean
            Get
                Return _boundingBoxIncludeInvisible
            End Get
            Set(ByVal value As Boolean)
                _boundingBoxIncludeInvisible = value
            End Set
        End Property
        ''' <summary>
        ''' The range properties accept any Double. That includes a minimum above its maximum, or a
        ''' minimum of zero or less on a log axis.
        ''' </summary>
        Public Property MinX() As Double
            Get
                Return _MinX
            End Get
            Set(ByVal value As Double)
                _MinX = value
            End Set
        End Property
        Public Property MinY() As Double
            Get
                Return _MinY
            End Get
            Set(ByVal value As Double)
                _MinY = value
            End Set
        End Property
        Public Property MinZ() As Double
            Get
                Return _MinZ
            End Get
            Set(ByVal value As Double)
                _MinZ = value
            End Set
        End Property
        Public Property MaxX() As Double
            Get
                Return _MaxX
            End Get
            Set(ByVal value As Double)
                _MaxX = value
            End Set
        End Property
        Public Property MaxY() As Double
            Get
                Return _MaxY
            End Get
            Set(ByVal value As Double)
                _MaxY = value
            End Set
        End Property
        Public Property MaxZ() As Double
            Get
                Return _MaxZ
            End Get
            Set(ByVal value As Double)
                _MaxZ = value
            End Set
        End Property
        Public Property ShowLegendDefault() As Boolean
            Get
                Return _showLegendDefault
            End Get
            Set(ByVal value As Boolean)
                _showLegendDefault = value
            End Set
        End Property
        Public Property AxisXTemplate() As Integer
            Get
                Return _AxisXTemplate
            End Get
            Set(ByVal value As Integer)
                _AxisXTemplate = value
            End Set
        End Property
        Public Property AxisYTemplate() As Integer
            Get
                Return _AxisYTemplate
            End Get
            Set(ByVal value As Integer)
                _AxisYTemplate = value
            End Set
        End Property
        Public Property AxisZTemplate() As Integer
            Get
                Return _AxisZTemplate
            End Get
            Set(ByVal value As Integer)
                _AxisZTemplate = value
            End Set
        End Property
        Public Property ShowXGridDefault() As Boolean
            Get
                Return _showXGridDefault
            End Get
            Set(ByVal value As Boolean)
                _showXGridDefault = value
            End Set
        End Property
        Public Property ShowXMinorGridDefault() As Boolean
            Get
                Return _showXMinorGridDefault
            End Get
            Set(ByVal value As Boolean)
                _showXMinorGridDefault = value
            End Set
        End Property
        Public Property ShowYGridDefault() As Boolean
            Get
                Return _showYGridDefault
            End Get
            Set(ByVal value As Boolean)
                _showYGridDefault = value
            End Set
        End Property
        Public Property ShowYMinorGridDefault() As Boolean
            Get
                Return _showYMinorGridDefault
            End Get
            Set(ByVal value As Boolean)
                _showYMinorGridDefault = value
            End Set
        End Property
        Public Property ShowZGridDefault() As Boolean
            Get
                Return _showZGridDefault
            End Get
            Set(ByVal value As Boolean)
                _showZGridDefault = value
            End Set
        End Property
        Public Property ShowZMinorGridDefault() As Boolean
            Get
                Return _showZMinorGridDefault
            End Get
            Set(ByVal value As Boolean)
                _showZMinorGridDefault = value
            End Set
        End Property
        Public Property ShowSeriesDataLabels() As List(Of Boolean)
            Get
                Return _showSeriesDataLabels
            End Get
            Set(ByVal value As List(Of Boolean))
                _showSeriesDataLabels = value
            End Set
        End Property
        Public Property DataLabelNum() As Integer
            Get
                Return _DataLabelNum
            End Get
            Set(ByVal value As Integer)
                _DataLabelNum = value
            End Set
        End Property
        Public Property Title() As String
            Get
                Return _Title
            End Get
            Set(ByVal value As String)
                _Title = value
            End Set
        End Property
        Public Property TitleTemplate() As Integer
            Get
                Return _TitleTemplate
            End Get
            Set(ByVal value As Integer)
                _TitleTemplate = value
            End Set
        End Property

        Public Property LabelTemplate() As Integer
            Get
                Return _LabelTemplate
            End Get
            Set(ByVal value As Integer)
                _LabelTemplate = value
            End Set
        End Property
        Public Property FootNote() As String
            Get
                Return _FootNote
            End Get
            Set(ByVal value As String)
                _FootNote = value
            End Set
        End Property
        Public Property FootNoteTemplate() As Integer
            Get
                Return _FootNoteTemplate
            End Get
            Set(ByVal value As Integer)
                _FootNoteTemplate = value
            End Set
        End Property
        Public Property LabelX() As String
            Get
                Return _LabelX
            End Get
            Set(ByVal value As String)
                _LabelX = value
            End Set
        End Property
        Public Property LabelY() As String
            Get
                Return _LabelY
            End Get
            Set(ByVal value As String)
                _LabelY = value
            End Set
        End Property
        Public Property LabelZ() As String
            Get
                Return _LabelZ
            End Get
            Set(ByVal value As String)
                _LabelZ = value
            End Set
        End Property
        ''' <summary>
        ''' Setting UnitsX alone leaves XUnitCategory untouched. Only SetLabelAndUnitsX empties the
        ''' category, and only when the units are empty.
        ''' </summary>
        Public Property UnitsX() As String
            Get
                Return _unitsX
            End Get
            Set(ByVal value As String)
                _unitsX = value
            End Set
        End Property
        Public Property UnitsY() As String
            Get
                Return _unitsY
            End Get
            Set(ByVal value As String)
                _unitsY = value
            End Set
        End Property
        Public Property UnitsZ() As String
            Get
                Return _unitsZ
            End Get
            Set(ByVal value As String)
                _unitsZ = value
            End Set
        End Property
        Public Property xScale() As Double
            Get
                Return _xScale
            End Get
            Set(ByVal value As Double)
                _xScale = value
            End Set
        End Property
        Public Property yScale() As Double
            Get
                Return _yScale
            End Get
            Set(ByVal value As Double)
                _yScale = value
            End Set
        End Property
        Public Property zScale() As Double
            Get
                Return _zScale
            End Get
            Set(ByVal value As Double)
                _zScale = value
            End Set
        End Property
        Public Property XUnitCategory() As String
            Get
                Return _xUnitCategory
            End Get
            Set(ByVal value As String)
                _xUnitCategory = value
            End Set
        End Property
        Public Property YUnitCategory() As String
            Get
                Return _yUnitCategory
            End Get
            Set(ByVal value As String)
                _yUnitCategory = value
            End Set
        End Property
        Public Property ZUnitCategory() As String
            Get
                Return _zUnitCategory
            End Get
            Set(ByVal value As String)
                _zUnitCategory = value
            End Set
        End Property

        Public Property ExtraParameterInfo() As String
            Get
                Return _ExtraParameterInfo
            End Get
            Set(ByVal value As String)
                _ExtraParameterInfo = value
            End Set
        End Property

        Public Property XMajorGridLineTemplate() As Integer
            Get
                Return _XMajorGridLineTemplate
            End Get
            Set(ByVal value As Integer)
                _XMajorGridLineTemplate = value
            End Set
        End Property
        Public Property YMajorGridLineTemplate() As Integer
            Get
                Return _YMajorGridLineTemplate
            End Get
            Set(ByVal value As Integer)
                _YMajorGridLineTemplate = value
            End Set
        End Property
        Public Property ZMajorGridLineTemplate() As Integer
            Get
                Return _ZMajorGridLineTemplate
            End Get
            Set(ByVal value As Integer)
                _ZMajorGridLineTemplate = value
            End Set
        End Property
        Public Property XMinorGridLineTemplate() As Integer
            Get
                Return _XMinorGridLineTemplate
            End Get
            Set(ByVal value As Integer)
                _XMinorGridLineTemplate = value
            End Set
        End Property
        Public Property YMinorGridLineTemplate() As Integer
            Get
                Return _YMinorGridLineTemplate
            End Get
            Set(ByVal value As Integer)
                _YMinorGridLineTemplate = value
            End Set
        End Property
        Public Property ZMinorGridLineTemplate() As Integer
            Get
                Return _ZMinorGridLineTemplate
            End Get
            Set(ByVal value As Integer)
                _ZMinorGridLineTemplate = value
            End Set
        End Property
        Public Property ExtraAxisXTemplate() As Integer
            Get
                Return _extraAxisXTemplate
            End Get
            Set(ByVal value As Integer)
                _extraAxisXTemplate = value
            End Set
        End Property
        Public Property extraAxisYTemplate() As Integer
            Get
                Return _extraAxisYTemplate
            End Get
            Set(ByVal value As Integer)
                _extraAxisYTemplate = value
            End Set
        End Property

        ''' <summary>
        ''' enableExtraAxis combines this flag with EnableExtraAxisY.
        ''' </summary>
        Public Property EnableExtraAxisX() As Boolean
            Get
                Return _enableExtraAxisX
            End Get
            Set(ByVal value As Boolean)
                _enableExtraAxisX = value
            End Set
        End Property
        Public Property EnableExtraAxisY() As Boolean
            Get
                Return _enableExtraAxisY
            End Get
            Set(ByVal value As Boolean)
                _enableExtraAxisY = value
            End Set
        End Property

        Public Property OriginalAxisDataIndex() As Integer
            Get
                Return _originalAxisDataIndex
            End Get
            Set(ByVal value As Integer)
                _originalAxisDataIndex = value
            End Set
        End Property

        Public Property ExtraAxisDataIndex() As Integer
            Get
                Return _extraAxisDataIndex
            End Get
            Set(ByVal value As Integer)
                _extraAxisDataIndex = value
            End Set
        End Property

        Public Property isRainbow() As Boolean
            Get
                Return _isRainbow
            End Get
            Set(ByVal value As Boolean)
                _isRainbow = value
            End Set
        End Property

        Public Property numContours() As Integer
            Get
                Return _numContours
            End Get
            Set(ByVal value As Integer)
                _numContours = value
            End Set
        End Property

        ''' <summary>
        ''' Changing the scheme after SetContourColorMap has run leaves the existing map on the old
        ''' scheme. The map follows the new scheme only after SetContourColorMap runs again.
        ''' </summary>
        Public Property contourColorScheme() As SVSFEModels.GeneralDEF.COLOR_SCHEME
            Get
                Return _contourColorScheme
            End Get
            Set(ByVal value As SVSFEModels.GeneralDEF.COLOR_SCHEME)
                _contourColorScheme = value
            End Set
        End Property

        Public Property useColorbands() As Boolean
            Get
                Return _useColorbands
            End Get
            Set(ByVal value As Boolean)
                _useColorbands = value
            End Set
        End Property

        Public Property overrideContourLineColor() As Boolean
            Get
                Return _overrideContourLineColor
            End Get
            Set(ByVal value As Boolean)
                _overrideContourLineColor = value
            End Set
        End Property

        Public Property overrideContourNumber() As Integer
            Get
                Return _overrideContourNumber
            End Get
            Set(ByVal value As Integer)
                _overrideContourNumber = value
            End Set
        End Property

        Public Property overrideColor() As Drawing.Color
            Get
                Return _overrideColor
            End Get
            Set(ByVal value As Drawing.Color)
                _overrideColor = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the map out of XML. After loading from XML it is Nothing, and contour
        ''' colour lookups throw until SetContourColorMap runs again.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public Property theColorMap() As SYMENIAUtilities.SYMENIAColorMap
            Get
                Return _theColorMap
            End Get
            Set(ByVal value As SYMENIAUtilities.SYMENIAColorMap)
                _theColorMap = value
            End Set
        End Property
        Public Property baseAxis() As AXIS_BASE_3D
            Get
                Return _baseAxis
            End Get
            Set(ByVal value As AXIS_BASE_3D)
                _baseAxis = value
            End Set
        End Property

        ''' <summary>
        ''' Example: for a template whose Key and akey are both 397, CreateSWCCTemplate runs, its
        ''' Clear sets Key to -1, and the last step puts 397 back. If Key and akey differed, the
        ''' preset for Key would be built but akey would be stored.
        ''' </summary>
        Private Sub CreateOneGraphTemplate(ByVal akey As Integer)
            ' With -1 nothing is reset and Key is left as it is.
            If akey = -1 Then
                Return
            End If
            ' The preset is picked from the current Key. akey only decides the early return and
            ' the Key stored at the end.
            Select Case Key
                Case 399
                    Create2DTemplate()
                Case 398
                    Create3DTemplate()
                Case 397
                    CreateSWCCTemplate()
                Case 396
                    CreateUHCTemplate()
                Case 395
                    CreateHeatTemplate()
                Case 394
                    CreateMultiLineTemplate()
                Case 393
                    CreateVWC3DTemplate()
                Case 392
                    CreateScatterDataTemplate()
                Case 391
                    CreateBarTemplate()
                Case 390
                    CreateTornadoTemplate()
                Case 389
                    CreateContour2DTemplate()
                Case 388
                    CreateContour3DTemplate()
                ' Three keys share the grain-size preset and three others share its finer variant.
                ' is2D answers True for all six.
                Case 381, 385, 386
                    CreateGrainsizeTemplate()
                Case 380, 382, 383
                    CreateGrainsizeFinerTemplate()
                Case 384
                    CreateStageDataTemplate()
                ' Key 520 lies outside the 380 to 399 range that the other presets use.
                Case 520
                    CreateClimateTypeTemplate()
                ' Key 387 matches a case but builds nothing, so the fields keep whatever they held
                ' before. Only Key is reassigned below.
                Case 387
            End Select
            ' This must come after the preset because every preset starts with Clear, which sets
            ' Key to -1.
            Key = akey
        End Sub
        Private Sub Create2DTemplate()
            ' Every preset starts with Clear, so any field it does not set keeps its default, and
            ' Key stays -1 until CreateOneGraphTemplate sets it again.
            Clear()
            ' Every axis here is fixed and linear: X and Y run from 0 to 10, and Z runs from -1 to
            ' 1.
            GraphType = GRAPH_TYPE.LINES_2D
            MinX = 0
            MinY = 0
            MinZ = -1
            MaxX = 10
            MaxY = 10
            MaxZ = 1
            AutomaticX = False
            AutomaticY = False
            AutomaticZ = False
            logX = False
            logY = False
            logZ = False
            ' Unlike Clear, this preset turns the legend and all grids off.
            ShowLegendDefault = False
            ShowXGridDefault = False
            ShowXMinorGridDefault = False
            ShowYGridDefault = False
            ShowYMinorGridDefault = False
            ShowZGridDefault = False
            ShowZMinorGridDefault = False
        End Sub
        Private Sub Create3DTemplate()
            Clear()
            ' This 3D surface preset fixes all three axes from 0 to 10 on linear scales. As in the
            ' 2D preset, the legend and grids are off. is2D answers False for key 398.
            GraphType = GRAPH_TYPE.SURFACE_STRIPS
            MinX = 0
            MinY = 0
            MinZ = 0
            MaxX = 10
            MaxY = 10
            MaxZ = 10
            AutomaticX = False
            AutomaticY = False
            AutomaticZ = False
            logX = False
            logY = False
            logZ = False
            ShowLegendDefault = False
            AxisXTemplate = DEFAULT_AXISXTEMPLATE
            AxisYTemplate = DEFAULT_AXISYTEMPLATE
            AxisZTemplate = DEFAULT_AXISZTEMPLATE
            ShowXGridDefault = False
            ShowXMinorGridDefault = False
            ShowYGridDefault = False
            ShowYMinorGridDefault = False
            ShowZGridDefault = False
            ShowZMinorGridDefault = False
        End Sub
        Private Sub CreateContour3DTemplate()
            Clear()
            ' Unlike the surface presets, this one lets all three axes scale automatically and
            ' keeps the major grids on. The 0 to 10 ranges are still stored.
            GraphType = GRAPH_TYPE.CONTOUR_3D
            MinX = 0
            MinY = 0
            MinZ = 0
            MaxX = 10
            MaxY = 10
            MaxZ = 10
            AutomaticX = True
            AutomaticY = True
            AutomaticZ = True
            AutoAspectRatio = True
            ShowLegendDefault = False
            ShowXGridDefault = True
            ShowXMinorGridDefault = False
            ShowYGridDefault = True
            ShowYMinorGridDefault = False
            ShowZGridDefault = True
            ShowZMinorGridDefault = False
            logX = False
            logY = False
            logZ = False
            AxisXTemplate = DEFAULT_AXISXTEMPLATE
            AxisYTemplate = DEFAULT_AXISYTEMPLATE
            AxisZTemplate = DEFAULT_AXISZTEMPLATE
            ' Contour presets turn rainbow colouring off, while Clear turns it on.
            isRainbow = False
        End Sub
        Private Sub CreateContour2DTemplate()
            Clear()
            ' The 2D contour preset keeps the Z range of -1 to 1 that most 2D presets store. All
            ' axes are automatic, and the legend and grids are off.
            GraphType = GRAPH_TYPE.CONTOUR_2D
            MinX = 0
            MinY = 0
            MinZ = -1
            MaxX = 10
            MaxY = 10
            MaxZ = 1
            AutomaticX = True
            AutomaticY = True
            AutomaticZ = True
            AutoAspectRatio = True
            ShowLegendDefault = False
            ShowXGridDefault = False
            ShowXMinorGridDefault = False
            ShowYGridDefault = False
            ShowYMinorGridDefault = False
            ShowZGridDefault = False
            ShowZMinorGridDefault = False
            logX = False
            logY = False
            ' logZ and the Z axis template keep the values Clear gave them.
            AxisXTemplate = DEFAULT_AXISXTEMPLATE
            AxisYTemplate = DEFAULT_AXISYTEMPLATE
            isRainbow = False
        End Sub
        Private Sub CreateScatterDataTemplate()
            Clear()
            ' The legend and major grids stay on from Clear, and logZ stays False from Clear.
            GraphType = GRAPH_TYPE.SCATTER_DATA
            MinX = 0
            MinY = 0
            MinZ = -1
            MaxX = 10
            MaxY = 10
            MaxZ = 1
            AutomaticX = True
            AutomaticY = True
            AutomaticZ = True
            AutoAspectRatio = True
            logX = False
            logY = False
            AxisXTemplate = DEFAULT_AXISXTEMPLATE
            AxisYTemplate = DEFAULT_AXISYTEMPLATE
        End Sub
        Private Sub CreateStageDataTemplate()
            Clear()
            ' The legend and major grids stay on from Clear, and logZ keeps Clear's False.
            GraphType = GRAPH_TYPE.STAGE_DATA
            MinX = 0
            MinY = 0
            MinZ = -1
            MaxX = 10
            MaxY = 10
            MaxZ = 1
            ' Only X is fixed, at 0 to 10. Y and Z scale automatically.
            AutomaticX = False
            AutomaticY = True
            AutomaticZ = True
            ShowXMinorGridDefault = False
            ShowYMinorGridDefault = False
            ShowZMinorGridDefault = False
            logX = False
            logY = False
            AxisXTemplate = DEFAULT_AXISXTEMPLATE
            AxisYTemplate = DEFAULT_AXISYTEMPLATE
        End Sub

        Private Sub CreateBarTemplate()
            Clear()
            ' The bar preset matches the scatter preset in every field except the graph type.
            GraphType = GRAPH_TYPE.BAR_2D
            MinX = 0
            MinY = 0
            MinZ = -1
            MaxX = 10
            MaxY = 10
            MaxZ = 1
            AutomaticX = True
            AutomaticY = True
            AutomaticZ = True
            AutoAspectRatio = True
            logX = False
            logY = False
            AxisXTemplate = DEFAULT_AXISXTEMPLATE
            AxisYTemplate = DEFAULT_AXISYTEMPLATE
        End Sub
        Private Sub CreateTornadoTemplate()
            Clear()
            ' The tornado preset differs from the bar preset in its graph type and in fixing the Z
            ' axis, whose automatic flag is False here.
            GraphType = GRAPH_TYPE.TORNADO
            MinX = 0
            MinY = 0
            MinZ = -1
            MaxX = 10
            MaxY = 10
            MaxZ = 1
            AutomaticX = True
            AutomaticY = True
            AutomaticZ = False
            AutoAspectRatio = True
            logX = False
            logY = False
            logZ = False
            AxisXTemplate = DEFAULT_AXISXTEMPLATE
            AxisYTemplate = DEFAULT_AXISYTEMPLATE
        End Sub
        Private Sub CreateSWCCTemplate()
            Clear()
            ' Y is stored as 0 to 1 but still scales automatically, and only the log X axis gets a
            ' minor grid. The X label carries the units "kPa" and the Y units are empty.
            ' SetLabelAndUnitsY therefore empties YUnitCategory, while XUnitCategory keeps
            ' whatever it held, because Clear does not reset it.
            GraphType = GRAPH_TYPE.LINES_2D
            ' A log axis needs a positive minimum. The range 0.001 to 100000 spans eight decades.
            MinX = 0.001
            MinY = 0
            MinZ = -1
            MaxX = 100000
            MaxY = 1
            MaxZ = 1
            AutomaticX = True
            AutomaticY = True
            AutomaticZ = False
            AutoAspectRatio = True
            SetLabelAndUnitsX("Soil suction", "kPa")
            SetLabelAndUnitsY("Volumetric water content", "")
            logX = True
            logY = False
            ShowXMinorGridDefault = True
            ShowYMinorGridDefault = False
            AxisXTemplate = 153
            AxisYTemplate = DEFAULT_AXISYTEMPLATE
            ' Two series, a line and then points, both coloured from the contour map by series
            ' index. The map must therefore be set before drawing.
            AddSeriesDefinition(171, 400, SERIES_DISPLAY_TYPE.LINE, SERIES_COLOR_SOURCE.CONTOUR_COLOR)
            AddSeriesDefinition(171, 126, SERIES_DISPLAY_TYPE.POINTS, SERIES_COLOR_SOURCE.CONTOUR_COLOR)
        End Sub
        Private Sub CreateUHCTemplate()
            Clear()
            ' Unlike the SWCC and heat presets, this one sets no labels or units, so the axes keep
            ' "X" and "Y ". Z stores 0 to 100000 with automatic scaling off.
            GraphType = GRAPH_TYPE.LINES_2D
            MinX = 0.001
            MinY = 0.001
            MinZ = 0
            MaxX = 100000
            MaxY = 100000
            MaxZ = 100000
            AutomaticX = True
            AutomaticY = True
            AutomaticZ = False
            AutoAspectRatio = True
            ' Both axes are logarithmic, from 0.001 to 100000. Two line series are followed by one
            ' point series.
            logX = True
            logY = True
            ShowXMinorGridDefault = True
            ShowYMinorGridDefault = True
            AxisXTemplate = 153
            AxisYTemplate = 153
            AddSeriesDefinition(171, 400, SERIES_DISPLAY_TYPE.LINE, SERIES_COLOR_SOURCE.CONTOUR_COLOR)
            AddSeriesDefinition(171, 400, SERIES_DISPLAY_TYPE.LINE, SERIES_COLOR_SOURCE.CONTOUR_COLOR)
            AddSeriesDefinition(171, 126, SERIES_DISPLAY_TYPE.POINTS, SERIES_COLOR_SOURCE.CONTOUR_COLOR)
        End Sub

        Private Sub CreateHeatTemplate()
            Clear()
            ' The heat preset matches the SWCC preset in ranges, log settings, templates and
            ' series. The differences are that Z also scales automatically and the Y label carries
            ' the units "J/kg-C".
            GraphType = GRAPH_TYPE.LINES_2D
            MinX = 0.001
            MinY = 0
            MinZ = -1
            MaxX = 100000
            MaxY = 1
            MaxZ = 1
            AutomaticX = True
            AutomaticY = True
            AutomaticZ = True
            AutoAspectRatio = True
            SetLabelAndUnitsX("Soil suction", "kPa")
            SetLabelAndUnitsY("Volumetric specific heat", "J/kg-C")
            logX = True
            logY = False
            ShowXMinorGridDefault = True
            ShowYMinorGridDefault = False
            AxisXTemplate = 153
            AxisYTemplate = DEFAULT_AXISYTEMPLATE
            AddSeriesDefinition(171, 400, SERIES_DISPLAY_TYPE.LINE, SERIES_COLOR_SOURCE.CONTOUR_COLOR)
            AddSeriesDefinition(171, 126, SERIES_DISPLAY_TYPE.POINTS, SERIES_COLOR_SOURCE.CONTOUR_COLOR)
        End Sub
        Private Sub CreateMultiLineTemplate()
            Clear()
            ' The multi-line preset matches the tornado preset field for field, except that its
            ' graph type is LINES_2D. It defines no series.
            GraphType = GRAPH_TYPE.LINES_2D
            MinX = 0
            MinY = 0
            MinZ = -1
            MaxX = 10
            MaxY = 10
            MaxZ = 1
            AutomaticX = True
            AutomaticY = True
            AutomaticZ = False
            AutoAspectRatio = True
            logX = False
            logY = False
            logZ = False
            AxisXTemplate = DEFAULT_AXISXTEMPLATE
            AxisYTemplate = DEFAULT_AXISYTEMPLATE
        End Sub
        Private Sub CreateGrainsizeTemplate()
            Clear()
            ' Like the other log-X presets, this one turns on the X minor grid and uses X template
            ' 153. Both labels have empty units, so both unit categories are emptied.
            GraphType = GRAPH_TYPE.LINES_2D
            ' The log X range 0.0001 to 1000 spans seven decades. Y is fixed at 0 to 100.
            MinX = 0.0001
            MinY = 0
            MinZ = -1
            MaxX = 1000
            MaxY = 100
            MaxZ = 1
            AutomaticX = True
            AutomaticY = False
            AutomaticZ = False
            AutoAspectRatio = True
            SetLabelAndUnitsX("Grain Size", "")
            SetLabelAndUnitsY("Percentage", "")
            logX = True
            logY = False
            logZ = False

            ShowXMinorGridDefault = True
            ShowYMinorGridDefault = False
            AxisXTemplate = 153
            AxisYTemplate = DEFAULT_AXISYTEMPLATE
        End Sub

        Private Sub CreateGrainsizeFinerTemplate()
            Clear()
            ' The log Y axis uses template 150, and the linear X axis keeps the default template.
            ' Both labels have empty units, so both unit categories are emptied.
            GraphType = GRAPH_TYPE.LINES_2D
            ' The axes are swapped compared with CreateGrainsizeTemplate: percentage is on a fixed
            ' linear X from 0 to 100, and grain size is on a log Y from 0.0001 to 1000.
            MinX = 0
            MinY = 0.0001
            MinZ = -1
            MaxX = 100
            MaxY = 1000
            MaxZ = 1
            AutomaticX = False
            AutomaticY = True
            AutomaticZ = False
            AutoAspectRatio = True
            SetLabelAndUnitsX("Percentage", "")
            SetLabelAndUnitsY("Grain Size", "")
            logX = False
            logY = True
            logZ = False

            ShowXMinorGridDefault = False
            ShowYMinorGridDefault = True
            AxisXTemplate = DEFAULT_AXISXTEMPLATE
            AxisYTemplate = 150
        End Sub

        Private Sub CreateClimateTypeTemplate()
            Clear()
            ' AutomaticZ also keeps Clear's True. X scales automatically over a stored 0 to 100.
            ' Both labels have empty units, so both unit categories are emptied.
            GraphType = GRAPH_TYPE.LINES_2D
            ' The Z range and logZ keep the values Clear gave them. Y is fixed at -100 to 120.
            MinX = 0
            MinY = -100
            MaxX = 100
            MaxY = 120
            AutomaticX = True
            AutomaticY = False
            AutoAspectRatio = True
            SetLabelAndUnitsX("Year", "")
            SetLabelAndUnitsY("Temperature", "")
            logX = False
            logY = False

            ShowXMinorGridDefault = False
            ShowYMinorGridDefault = False
            AxisXTemplate = DEFAULT_AXISXTEMPLATE
            AxisYTemplate = DEFAULT_AXISYTEMPLATE
        End Sub

        Private Sub CreateVWC3DTemplate()
            Clear()
            ' Both horizontal axes are logarithmic from 0.001 to 10000 and scale automatically,
            ' and Z is linear from 0 to 10. No labels are set, so the axes keep "X", "Y " and "Z".
            GraphType = GRAPH_TYPE.SURFACE_STRIPS
            MinX = 0.001
            MinY = 0.001
            MinZ = 0
            MaxX = 10000
            MaxY = 10000
            MaxZ = 10
            AutomaticX = True
            AutomaticY = True
            AutomaticZ = True
            AutoAspectRatio = True
            logX = True
            logY = True
            logZ = False

            ' Set after Clear so it survives the preset. A constructor given a title replaces it
            ' afterwards.
            Title = "Volumetric Water Content"
            AxisXTemplate = DEFAULT_AXISXTEMPLATE
            AxisYTemplate = DEFAULT_AXISYTEMPLATE
            AxisZTemplate = DEFAULT_AXISZTEMPLATE
            ' This is the only preset that puts the Y axis at the bottom of the 3D view.
            baseAxis = AXIS_BASE_3D.Y
        End Sub


        ''' <summary>
        ''' An empty units value also clears XUnitCategory. Non-empty units leave the category as it
        ''' was, so the caller must set the category to match the new units.
        ''' </summary>
        Public Sub SetLabelAndUnitsX(ByVal label As String, Optional ByVal units As String = "")
            LabelX = label
            UnitsX = units
            ' Visual Basic's = treats Nothing as equal to an empty string. Passing Nothing as
            ' units therefore also clears the category, and UnitsX is then Nothing.
            If units = String.Empty Then
                XUnitCategory = ""
            End If
        End Sub

        ''' <summary>
        ''' Same rule as the X axis: empty units clear YUnitCategory.
        ''' </summary>
        Public Sub SetLabelAndUnitsY(ByVal label As String, Optional ByVal units As String = "")
            LabelY = label
            UnitsY = units
            If units = String.Empty Then
                YUnitCategory = ""
            End If
        End Sub
        ''' <summary>
        ''' Unlike the X and Y versions, this never changes ZUnitCategory.
        ''' </summary>
        Public Sub SetLabelAndUnitsZ(ByVal label As String, Optional ByVal units As String = "")
            ' Only ClearSeries empties ZUnitCategory.
            LabelZ = label
            UnitsZ = units
        End Sub

        ''' <summary>
        ''' Appends one series to the four per-series lists at once, so entry i in each list belongs
        ''' to series i. GetLineColor reads them by that shared index.
        ''' </summary>
        Public Sub AddSeriesDefinition(ByVal lineTemplate As Integer, ByVal pointTemplate As Integer,
                                       ByVal displayType As SERIES_DISPLAY_TYPE, ByVal colorSource As SERIES_COLOR_SOURCE)
            ' Each Add goes through a list property. If one list had been replaced with Nothing,
            ' the call throws at that list after the earlier lists have already grown, and the
            ' lists are left with unequal lengths.
            seriesLineTemplates.Add(lineTemplate)
            seriesPointTemplates.Add(pointTemplate)
            seriesDisplayType.Add(displayType)
            seriesColorSource.Add(colorSource)
        End Sub

        ''' <summary>
        ''' Replaces any existing map. The map is built from contourColorScheme, so set the scheme
        ''' before calling. There is one level for each entry the new map's ColorLevels holds,
        ''' spread evenly from min to max inclusive.
        ''' </summary>
        Public Sub SetContourColorMap(ByVal min As Single, ByVal max As Single)
            _theColorMap = New SYMENIAUtilities.SYMENIAColorMap(contourColorScheme, 256)
            ' cl gets exactly as many entries as the new map's ColorLevels, so the assignment at
            ' the end keeps the level count unchanged.
            Dim cl(_theColorMap.ColorLevels.Length - 1) As Double
            For i As Integer = 0 To cl.Length - 1
                ' Level i = min + i*(max-min)/(n-1) in single precision, rounded to 6 significant
                ' digits. With n = 5, min 0 and max 1 the levels are 0, 0.25, 0.5, 0.75 and 1. If
                ' min = max, all levels are equal.
                cl(i) = Miscellaneous.RoundSignificantDigits(CType(min + i * (max - min) / (cl.Length - 1), Single), 6)
            Next
            ' GetOneContourColor tests values against the first and last of these levels. The min
            ' and max passed here therefore become the bounds outside which every colour is
            ' Color.Empty.
            _theColorMap.ColorLevels = cl
        End Sub


        ''' <summary>
        ''' Needs theColorMap set, normally by SetContourColorMap. Without it this throws
        ''' InvalidDataException instead of returning a colour.
        ''' </summary>
        Public Function GetOneContourColor(ByVal colorValue As Single) As Drawing.Color
            Dim aColor As New Drawing.Color
            If theColorMap Is Nothing Then
                Throw New IO.InvalidDataException("Contour Color Map is undefined.")
            End If
            ' Values outside the first-to-last level range are not clamped; they give Color.Empty,
            ' and so does NaN. If the map was built with max below min, the levels descend, no
            ' value passes this test, and every colour is Color.Empty.
            If colorValue >= theColorMap.ColorLevels(0) AndAlso colorValue <= theColorMap.ColorLevels(theColorMap.ColorLevels.Length - 1) Then
                ' ContourColor must return at least three bytes, or indexing c(2) on the next line
                ' throws IndexOutOfRangeException. Example: with levels from 0 to 1, the value 0.5
                ' passes the test and is looked up, while 1.01 returns Color.Empty without any
                ' lookup.
                Dim c() As Byte = theColorMap.ContourColor(colorValue)

                ' Only the first three bytes are used, as red, green and blue. FromArgb with three
                ' values makes the colour fully opaque.
                aColor = Drawing.Color.FromArgb(CInt(c(0)), CInt(c(1)), CInt(c(2)))
                Return aColor
            End If
            Return System.Drawing.Color.Empty
        End Function

        ''' <summary>
        ''' Picks which points of a series of ListLength points get a data label, spaced evenly from
        ''' index 0. Example: DataLabelNum 4 and ListLength 10 give a step of 2.5 and indices 0, 2,
        ''' 5, 8, because CInt rounds halves to even (2.5 to 2, 7.5 to 8).
        ''' </summary>
        Public Function GetDataLabelIndexList(ByVal ListLength As Integer) As List(Of Integer)
            Dim anIndexList As New List(Of Integer)
            ' The last index is ListLength minus one step, and the step is above 1 in this branch,
            ' so indices stay below ListLength. A DataLabelNum of 0 or less makes the loop run no
            ' times and returns an empty list without dividing.
            If DataLabelNum < ListLength Then
                For labelIndex As Integer = 0 To DataLabelNum - 1
                    ' Visual Basic's / on two Integers yields a Double, so the step keeps its
                    ' fraction. DataLabelNum 3 with ListLength 10 gives a step of 3.333 and the
                    ' indices 0, 3 and 7, because 6.667 rounds to 7.
                    anIndexList.Add(CInt(labelIndex * (ListLength / DataLabelNum)))
                Next
            Else
                ' When DataLabelNum is at least ListLength, every point is labelled. A ListLength
                ' of 0 or less gives an empty list.
                For labelIndex As Integer = 0 To ListLength - 1
                    ' Example: DataLabelNum 10 with ListLength 6 gives 0 through 5. Equal values
                    ' also land here, so 10 and 10 give 0 through 9.
                    anIndexList.Add(labelIndex)
                Next

            End If
            Return anIndexList
        End Function
        ''' <summary>
        ''' Preset keys answer from the key alone, whatever GraphType holds. Custom keys answer from
        ''' GraphType. Any other key is False.
        ''' </summary>
        Public Function is2D() As Boolean
            Dim is3DGraph As Boolean = False

            ' These keys must stay in step with the presets in CreateOneGraphTemplate. Key 387
            ' answers True here although it builds no preset.
            Select Case Key
                Case 399
                    Return True
                ' Key 398 builds the SURFACE_STRIPS preset and answers False. So do 393 and 388,
                ' whose presets set SURFACE_STRIPS and CONTOUR_3D.
                Case 398
                    Return False
                Case 397
                    Return True
                Case 396
                    Return True
                Case 395
                    Return True
                Case 394
                    Return True
                Case 393
                    Return False
                Case 392
                    Return True
                Case 391
                    Return True
                Case 390
                    Return True
                Case 389
                    Return True
                Case 388
                    Return False
                Case 387
                    Return True
                Case 381, 385, 386
                    Return True
                Case 380, 382, 383
                    Return True
                Case 384
                    Return True
                Case 520
                    Return True
                ' Keys without a case here fall through to the custom-key test below.
                Case Else

            End Select
            ' Only these four graph types count as 3D, so a new 3D graph type must be added to
            ' this case.
            If IsKeyCustom Then
                ' Example: a template with preset key 399 whose constructor set SURFACE never
                ' reaches this test and answers True. A custom key with SURFACE answers False.
                Select Case GraphType
                    Case GRAPH_TYPE.LINES_3D, GRAPH_TYPE.SURFACE, GRAPH_TYPE.SURFACE_STRIPS, GRAPH_TYPE.CONTOUR_3D
                        Return False
                    Case Else
                        Return True
                End Select
            End If
            Return False
        End Function
        Public Function enableExtraAxis() As Boolean
            ' Only the two enable flags are consulted. The extra-axis templates and data indices
            ' do not affect the result.
            Return (EnableExtraAxisX OrElse EnableExtraAxisY)
        End Function
        ''' <summary>
        ''' Field-by-field equality. The base fields are compared first, then the lists, the numbers
        ''' and the strings of this class. The first difference returns False.
        ''' </summary>
        Public Shared Operator =(ByVal l As SYMENIAGraphTemplate, ByVal r As SYMENIAGraphTemplate) As Boolean
            ' The cast makes the TemplateBase operator compare the base fields.
            If CType(l, TemplateBase) <> CType(r, TemplateBase) Then
                Return False
            End If
            ' From here on, the fields of l are read directly and r is read through properties
            ' that return the same fields. Once the base comparison has passed, both operands must
            ' be non-Nothing, or reading l's fields throws NullReferenceException.
            If l._graphType <> r.GraphType Then
                Return False
            End If
            If l._legendTemplate <> r.legendTemplate Then
                Return False
            End If
            ' Two Nothing lists count as equal. Otherwise the counts must match and then every
            ' item must match in order. The same rule applies to each list below.
            If l._legendLabels Is Nothing AndAlso r.legendLabels IsNot Nothing Then
                Return False
            ElseIf l._legendLabels IsNot Nothing AndAlso r.legendLabels Is Nothing Then
                Return False
            ElseIf l._legendLabels IsNot Nothing AndAlso r.legendLabels IsNot Nothing Then
                If l._legendLabels.Count <> r.legendLabels.Count Then
                    Return False
                End If
                For i As Integer = 0 To l.legendLabels.Count - 1
                    If l.legendLabels(i) <> r.legendLabels(i) Then
                        Return False
                    End If
                Next
            End If
            If l._seriesLabelLocations Is Nothing AndAlso r.seriesLabelLocations IsNot Nothing Then
                Return False
            ElseIf l._seriesLabelLocations IsNot Nothing AndAlso r.seriesLabelLocations Is Nothing Then
                Return False
            ElseIf l._seriesLabelLocations IsNot Nothing AndAlso r.seriesLabelLocations IsNot Nothing Then
                If l._seriesLabelLocations.Count <> r.seriesLabelLocations.Count Then
                    Return False
                End If
                For i As Integer = 0 To l.seriesLabelLocations.Count - 1
                    If l.seriesLabelLocations(i) <> r.seriesLabelLocations(i) Then
                        Return False
                    End If
                Next
            End If
            If l._seriesLabels Is Nothing AndAlso r.seriesLabels IsNot Nothing Then
                Return False
            ElseIf l._seriesLabels IsNot Nothing AndAlso r.seriesLabels Is Nothing Then
                Return False
            ElseIf l._seriesLabels IsNot Nothing AndAlso r.seriesLabels IsNot Nothing Then
                If l._seriesLabels.Count <> r.seriesLabels.Count Then
                    Return False
                End If
                For i As Integer = 0 To l.seriesLabels.Count - 1
                    If l.seriesLabels(i) <> r.seriesLabels(i) Then
                        Return False
                    End If
                Next
            End If
            If l._seriesLabelVisibles Is Nothing AndAlso r.seriesLabelVisibles IsNot Nothing Then
                Return False
            ElseIf l._seriesLabelVisibles IsNot Nothing AndAlso r.seriesLabelVisibles Is Nothing Then
                Return False
            ElseIf l._seriesLabelVisibles IsNot Nothing AndAlso r.seriesLabelVisibles IsNot Nothing Then
                If l._seriesLabelVisibles.Count <> r.seriesLabelVisibles.Count Then
                    Return False
                End If
                For i As Integer = 0 To l.seriesLabelVisibles.Count - 1
                    If l.seriesLabelVisibles(i) <> r.seriesLabelVisibles(i) Then
                        Return False
                    End If
                Next
            End If
            If l._seriesLabelTemplate <> r.seriesLabelTemplate Then
                Return False
            End If
            If l._seriesLineTemplates Is Nothing AndAlso r.seriesLineTemplates IsNot Nothing Then
                Return False
            ElseIf l._seriesLineTemplates IsNot Nothing AndAlso r.seriesLineTemplates Is Nothing Then
                Return False
            ElseIf l._seriesLineTemplates IsNot Nothing AndAlso r.seriesLineTemplates IsNot Nothing Then
                If l._seriesLineTemplates.Count <> r.seriesLineTemplates.Count Then
                    Return False
                End If
                For i As Integer = 0 To l.seriesLineTemplates.Count - 1
                    If l.seriesLineTemplates(i) <> r.seriesLineTemplates(i) Then
                        Return False
                    End If
                Next
            End If
            If l._seriesPointTemplates Is Nothing AndAlso r.seriesPointTemplates IsNot Nothing Then
                Return False
            ElseIf l._seriesPointTemplates IsNot Nothing AndAlso r.seriesPointTemplates Is Nothing Then
                Return False
            ElseIf l._seriesPointTemplates IsNot Nothing AndAlso r.seriesPointTemplates IsNot Nothing Then
                If l._seriesPointTemplates.Count <> r.seriesPointTemplates.Count Then
                    Return False
                End If
                For i As Integer = 0 To l.seriesPointTemplates.Count - 1
                    If l.seriesPointTemplates(i) <> r.seriesPointTemplates(i) Then
                        Return False
                    End If
                Next
            End If
            If l._seriesDisplayType Is Nothing AndAlso r.seriesDisplayType IsNot Nothing Then
                Return False
            ElseIf l._seriesDisplayType IsNot Nothing AndAlso r.seriesDisplayType Is Nothing Then
                Return False
            ElseIf l._seriesDisplayType IsNot Nothing AndAlso r.seriesDisplayType IsNot Nothing Then
                If l._seriesDisplayType.Count <> r.seriesDisplayType.Count Then
                    Return False
                End If
                For i As Integer = 0 To l.seriesDisplayType.Count - 1
                    If l.seriesDisplayType(i) <> r.seriesDisplayType(i) Then
                        Return False
                    End If
                Next
            End If
            If l._seriesColorSource Is Nothing AndAlso r.seriesColorSource IsNot Nothing Then
                Return False
            ElseIf l._seriesColorSource IsNot Nothing AndAlso r.seriesColorSource Is Nothing Then
                Return False
            ElseIf l._seriesColorSource IsNot Nothing AndAlso r.seriesColorSource IsNot Nothing Then
                If l._seriesColorSource.Count <> r.seriesColorSource.Count Then
                    Return False
                End If
                For i As Integer = 0 To l.seriesColorSource.Count - 1
                    If l.seriesColorSource(i) <> r.seriesColorSource(i) Then
                        Return False
                    End If
                Next
            End If
            If l._logX <> r.logX Then
                Return False
            End If
            If l._logY <> r.logY Then
                Return False
            End If
            If l._logZ <> r.logZ Then
                Return False
            End If
            If l._AutomaticX <> r.AutomaticX Then
                Return False
            End If
            If l._AutomaticY <> r.AutomaticY Then
                Return False
            End If
            If l._AutomaticZ <> r.AutomaticZ Then
                Return False
            End If
            If l._AutoAspectRatio <> r.AutoAspectRatio Then
                Return False
            End If
            If l._boundingBoxIncludeInvisible <> r._boundingBoxIncludeInvisible Then
                Return False
            End If
            ' Ranges and scales must match exactly, so values that differ only by rounding, such
            ' as 0.1 + 0.2 and 0.3, compare unequal.
            If l._MinX <> r.MinX Then
                Return False
            End If
            If l._MinY <> r.MinY Then
                Return False
            End If
            If l._MinZ <> r.MinZ Then
                Return False
            End If
            If l._MaxX <> r.MaxX Then
                Return False
            End If
            If l._MaxY <> r.MaxY Then
                Return False
            End If
            If l._MaxZ <> r.MaxZ Then
                Return False
            End If
            If l._showLegendDefault <> r.ShowLegendDefault Then
                Return False
            End If
            If l._AxisXTemplate <> r.AxisXTemplate Then
                Return False
            End If
            If l._AxisYTemplate <> r.AxisYTemplate Then
                Return False
            End If
            If l._AxisZTemplate <> r.AxisZTemplate Then
                Return False
            End If
            If l._showXGridDefault <> r.ShowXGridDefault Then
                Return False
            End If
            If l._showXMinorGridDefault <> r.ShowXMinorGridDefault Then
                Return False
            End If
            If l._showYGridDefault <> r.ShowYGridDefault Then
                Return False
            End If
            If l._showYMinorGridDefault <> r.ShowYMinorGridDefault Then
                Return False
            End If
            If l._showZGridDefault <> r.ShowZGridDefault Then
                Return False
            End If
            If l._showZMinorGridDefault <> r.ShowZMinorGridDefault Then
                Return False
            End If
            If l._seriesLabelTemplate <> r.seriesLabelTemplate Then
                Return False
            End If
            If l._showSeriesDataLabels Is Nothing AndAlso r.ShowSeriesDataLabels IsNot Nothing Then
                Return False
            ElseIf l._showSeriesDataLabels IsNot Nothing AndAlso r.ShowSeriesDataLabels Is Nothing Then
                Return False
            ElseIf l._showSeriesDataLabels IsNot Nothing AndAlso r.ShowSeriesDataLabels IsNot Nothing Then
                If l._showSeriesDataLabels.Count <> r.ShowSeriesDataLabels.Count Then
                    Return False
                End If
                For i As Integer = 0 To l.ShowSeriesDataLabels.Count - 1
                    If l.ShowSeriesDataLabels(i) <> r.ShowSeriesDataLabels(i) Then
                        Return False
                    End If
                Next
            End If
            If l._DataLabelNum <> r.DataLabelNum Then
                Return False
            End If
            ' Visual Basic's string <> treats Nothing and an empty string as equal, so a Nothing
            ' title matches an empty one. The same holds for every string field below.
            If l._Title <> r.Title Then
                Return False
            End If
            If l._TitleTemplate <> r.TitleTemplate Then
                Return False
            End If
            If l._LabelTemplate <> r._LabelTemplate Then
                Return False
            End If
            If l._FootNote <> r.FootNote Then
                Return False
            End If
            If l._FootNoteTemplate <> r.FootNoteTemplate Then
                Return False
            End If
            If l._LabelX <> r._LabelX Then
                Return False
            End If
            If l._LabelY <> r._LabelY Then
                Return False
            End If
            If l._LabelZ <> r._LabelZ Then
                Return False
            End If
            If l._unitsX <> r._unitsX Then
                Return False
            End If
            If l._unitsY <> r._unitsY Then
                Return False
            End If
            If l._unitsZ <> r._unitsZ Then
                Return False
            End If
            If l._XMajorGridLineTemplate <> r.XMajorGridLineTemplate Then
                Return False
            End If
            If l._YMajorGridLineTemplate <> r.YMajorGridLineTemplate Then
                Return False
            End If
            If l._ZMajorGridLineTemplate <> r.ZMajorGridLineTemplate Then
                Return False
            End If
            If l._XMinorGridLineTemplate <> r.XMinorGridLineTemplate Then
                Return False
            End If
            If l._YMinorGridLineTemplate <> r.YMinorGridLineTemplate Then
                Return False
            End If
            If l._ZMinorGridLineTemplate <> r.ZMinorGridLineTemplate Then
                Return False
            End If
            If l._extraAxisXTemplate <> r.ExtraAxisXTemplate Then
                Return False
            End If

            If l._extraAxisYTemplate <> r.extraAxisYTemplate Then
                Return False
            End If
            If l._enableExtraAxisX <> r.EnableExtraAxisX Then
                Return False
            End If
            If l._enableExtraAxisY <> r.EnableExtraAxisY Then
                Return False
            End If
            If l._originalAxisDataIndex <> r.OriginalAxisDataIndex Then
                Return False
            End If
            If l._extraAxisDataIndex <> r.ExtraAxisDataIndex Then
                Return False
            End If

            If l._xScale <> r.xScale Then
                Return False
            End If
            If l._yScale <> r.yScale Then
                Return False
            End If
            If l._zScale <> r.zScale Then
                Return False
            End If
            If l._xUnitCategory <> r.XUnitCategory Then
                Return False
            End If
            If l._yUnitCategory <> r.YUnitCategory Then
                Return False
            End If
            If l._zUnitCategory <> r.ZUnitCategory Then
                Return False
            End If
            If l._ExtraParameterInfo <> r.ExtraParameterInfo Then
                Return False
            End If
            If l._isRainbow <> r.isRainbow Then
                Return False
            End If
            If l._numContours <> r.numContours Then
                Return False
            End If
            If l._contourColorScheme <> r.contourColorScheme Then
                Return False
            End If
            If l._useColorbands <> r.useColorbands Then
                Return False
            End If
            If l._overrideContourLineColor <> r.overrideContourLineColor Then
                Return False
            End If
            If l._overrideContourNumber <> r.overrideContourNumber Then
                Return False
            End If
            ' Color equality also checks whether a colour is named. Color.Yellow and
            ' Color.FromArgb(255, 255, 0) therefore compare unequal, although they draw the same.
            If l._overrideColor <> r.overrideColor Then
                Return False
            End If
            ' Maps are compared by reference. Two maps built by separate SetContourColorMap calls
            ' with the same arguments are unequal. Templates linked by MemberCopy or Clone share
            ' one map and compare equal here.
            If l._theColorMap IsNot r.theColorMap Then
                Return False
            End If
            If l._baseAxis <> r.baseAxis Then
                Return False
            End If
            Return True
        End Operator
        Public Shared Operator <>(ByVal val1 As SYMENIAGraphTemplate, ByVal val2 As SYMENIAGraphTemplate) As Boolean
            ' This is defined as the negation of =, so every rule of that operator applies here in
            ' reverse.
            Return Not (val1 = val2)
        End Operator
        ''' <summary>
        ''' Copies the base fields, then every field of this class. Only legendLabels gets a new
        ''' list. The series lists, ShowSeriesDataLabels and theColorMap end up as the same objects
        ''' as in obj, so Add, Clear or ClearSeries on either template changes both. Clone gives
        ''' separate lists.
        ''' </summary>
        Public Overloads Overrides Sub MemberCopy(ByVal obj As Object)
            ' Copying onto itself would first set _legendLabels to Nothing and then read
            ' s.legendLabels, which is that same field, so the legend labels would be lost. This
            ' early exit prevents that.
            If Object.ReferenceEquals(Me, obj) Then
                Exit Sub
            End If
            ' The base fields are copied first, so Key and Name come from obj. The constructors
            ' that take graphKey or aName overwrite them afterwards.
            MyBase.MemberCopy(obj)

            Dim s As SYMENIAGraphTemplate
            ' CType throws InvalidCastException for any other type, and by then the base fields
            ' have already been copied.
            s = CType(obj, SYMENIAGraphTemplate)

            _graphType = s.GraphType
            _legendTemplate = s.legendTemplate
            ' Setting Nothing first means that a Nothing source list stays Nothing here, instead
            ' of leaving the old list in place.
            _legendLabels = Nothing
            If s.legendLabels IsNot Nothing Then
                _legendLabels = New List(Of String)(s.legendLabels)
            End If
            ' These lists are shared with s from here on, not copied.
            _seriesLabelLocations = s.seriesLabelLocations
            _seriesLabels = s.seriesLabels
            _seriesLabelVisibles = s._seriesLabelVisibles
            _seriesLabelTemplate = s.seriesLabelTemplate
            _seriesLineTemplates = s.seriesLineTemplates

            _seriesPointTemplates = s.seriesPointTemplates
            _seriesDisplayType = s.seriesDisplayType
            _seriesColorSource = s.seriesColorSource
            _logX = s.logX
            _logY = s.logY
            _logZ = s.logZ
            _AutomaticX = s.AutomaticX
            _AutomaticY = s.AutomaticY
            _AutomaticZ = s.AutomaticZ
            _AutoAspectRatio = s.AutoAspectRatio
            _boundingBoxIncludeInvisible = s._boundingBoxIncludeInvisible
            _MinX = s.MinX
            _MinY = s.MinY
            _MinZ = s.MinZ
            _MaxX = s.MaxX
            _MaxY = s.MaxY
            _MaxZ = s.MaxZ
            _showLegendDefault = s.ShowLegendDefault
            _AxisXTemplate = s.AxisXTemplate
            _AxisYTemplate = s.AxisYTemplate
            _AxisZTemplate = s.AxisZTemplate
            _showXGridDefault = s.ShowXGridDefault
            _showXMinorGridDefault = s.ShowXMinorGridDefault
            _showYGridDefault = s.ShowYGridDefault
            _showYMinorGridDefault = s.ShowYMinorGridDefault
            _showZGridDefault = s.ShowZGridDefault
            _showZMinorGridDefault = s.ShowZMinorGridDefault

            _showSeriesDataLabels = s.ShowSeriesDataLabels
            _DataLabelNum = s.DataLabelNum
            _Title = s.Title
            _TitleTemplate = s.TitleTemplate
            _LabelTemplate = s._LabelTemplate
            _FootNote = s.FootNote
            _FootNoteTemplate = s.FootNoteTemplate

            _LabelX = s._LabelX
            _LabelY = s._LabelY
            _LabelZ = s._LabelZ
            _unitsX = s._unitsX
            _unitsY = s._unitsY
            _unitsZ = s._unitsZ
            _XMajorGridLineTemplate = s.XMajorGridLineTemplate
            _YMajorGridLineTemplate = s.YMajorGridLineTemplate
            _ZMajorGridLineTemplate = s.ZMajorGridLineTemplate
            _XMinorGridLineTemplate = s.XMinorGridLineTemplate
            _YMinorGridLineTemplate = s.YMinorGridLineTemplate
            _ZMinorGridLineTemplate = s.ZMinorGridLineTemplate
            _extraAxisXTemplate = s.ExtraAxisXTemplate
            _extraAxisYTemplate = s.extraAxisYTemplate
            _enableExtraAxisX = s.EnableExtraAxisX
            _enableExtraAxisY = s.EnableExtraAxisY
            _originalAxisDataIndex = s.OriginalAxisDataIndex
            _extraAxisDataIndex = s.ExtraAxisDataIndex
            _xScale = s.xScale
            _yScale = s.yScale
            _zScale = s.zScale
            _xUnitCategory = s.XUnitCategory
            _yUnitCategory = s.YUnitCategory
            _zUnitCategory = s.ZUnitCategory
            _ExtraParameterInfo = s.ExtraParameterInfo
            _isRainbow = s.isRainbow
            _numContours = s.numContours
            _contourColorScheme = s.contourColorScheme
            _useColorbands = s.useColorbands
            _overrideContourLineColor = s.overrideContourLineColor
            _overrideContourNumber = s.overrideContourNumber
            _overrideColor = s.overrideColor
            ' Because the map is shared, SetContourColorMap on either template replaces only that
            ' template's reference. Changes made through the map's own members are seen by both
            ' templates.
            _theColorMap = s.theColorMap
            _baseAxis = s.baseAxis
        End Sub
        ''' <summary>
        ''' Runs MemberCopy, then replaces the legend labels and every series list with new copies,
        ''' so later edits to either template stay apart. theColorMap is still the same object as in
        ''' obj.
        ''' </summary>
        Public Sub Clone(ByVal obj As Object)
            ' MemberCopy links the lists first, and the steps below swap each shared list for a
            ' copy. If obj is this same object, MemberCopy returns at once and each list is copied
            ' into a new list with the same items.
            MemberCopy(obj)
            Dim s As SYMENIAGraphTemplate
            s = CType(obj, SYMENIAGraphTemplate)

            ' Each list on obj must be non-Nothing here, because New List(Of T) throws
            ' ArgumentNullException when given Nothing.
            _legendLabels = New List(Of String)(s.legendLabels)
            _seriesLabelLocations = New List(Of SERIES_LABEL_LOCATION)(s.seriesLabelLocations)
            _seriesLabels = New List(Of String)(s.seriesLabels)
            _seriesLabelVisibles = New List(Of Boolean)(s.seriesLabelVisibles)
            _seriesLineTemplates = New List(Of Integer)(s.seriesLineTemplates)

            _seriesPointTemplates = New List(Of Integer)(s.seriesPointTemplates)
            _seriesDisplayType = New List(Of SERIES_DISPLAY_TYPE)(s.seriesDisplayType)
            _seriesColorSource = New List(Of SERIES_COLOR_SOURCE)(s.seriesColorSource)

            ' After this, every list differs by reference from obj's but holds the same items. The
            ' two templates therefore still compare equal with =, because = compares lists item by
            ' item and the map stays shared.
            _showSeriesDataLabels = New List(Of Boolean)(s.ShowSeriesDataLabels)
        End Sub
        ''' <summary>
        ''' For report keys the stored ranges are discarded: all three axes go back to automatic
        ''' with 0 to 1 ranges, and the aspect ratio goes back to automatic.
        ''' </summary>
        Public Overridable Sub Validate()
            ' Templates with other keys keep their ranges and automatic flags unchanged.
            If Me.IsKeyReport Then
                _AutomaticX = True
                _AutomaticY = True
                _AutomaticZ = True
                _AutoAspectRatio = True
                _MinX = 0.0
                _MinY = 0.0
                _MinZ = 0.0
                _MaxX = 1.0
                _MaxY = 1.0
                _MaxZ = 1.0
            End If
        End Sub

        ''' <summary>
        ''' Returns the colour for series index according to its entry in seriesColorSource. An
        ''' index outside that list gives Black. The contour sources throw InvalidDataException when
        ''' theColorMap is not set, except CONTOUR_COLOR_3D with no chart data, which gives Black
        ''' first.
        ''' </summary>
        Public Function GetLineColor(ByVal index As Integer,
                                     ByVal theChartData As SYMENIA.SVSFEModels.SYMENIAGraphDataD,
                                     ByVal ViewTemplate As LanroRenTemplate) As Drawing.Color

            Dim theColor As Drawing.Color = Drawing.Color.Black
            ' Example: with the two series of the SWCC preset, indices 0 and 1 are looked up,
            ' while 2 or -1 return Black at once.
            If index < 0 OrElse index >= seriesColorSource.Count Then
                Return theColor
            End If

            Select Case seriesColorSource(index)
                Case SERIES_COLOR_SOURCE.CONTOUR_COLOR
                    ' The series index itself is the colour value. It must fall inside the map's
                    ' level range, or the series gets Color.Empty.
                    theColor = GetOneContourColor(index)
                Case SERIES_COLOR_SOURCE.CONTOUR_COLOR_3D
                    If theChartData Is Nothing Then
                        theColor = Drawing.Color.Black
                    Else
                        ' The colour value comes from the chart data for this series and is
                        ' narrowed to Single before lookup.
                        theColor = GetOneContourColor(CSng(theChartData.GenColorValue(index, Me)))
                    End If
                Case SERIES_COLOR_SOURCE.FORCE_BLACK
                    theColor = Drawing.Color.Black
                Case SERIES_COLOR_SOURCE.FORCE_BLUE
                    theColor = Drawing.Color.Blue
                Case SERIES_COLOR_SOURCE.FORCE_BROWN
                    theColor = Drawing.Color.Brown
                Case SERIES_COLOR_SOURCE.FORCE_DARK_BLUE
                    theColor = Drawing.Color.DarkBlue
                Case SERIES_COLOR_SOURCE.FORCE_DARK_GOLDENROD
                    theColor = Drawing.Color.DarkGoldenrod
                Case SERIES_COLOR_SOURCE.FORCE_DARK_KHAKI
                    theColor = Drawing.Color.DarkKhaki
                Case SERIES_COLOR_SOURCE.FORCE_DARK_RED
                    theColor = Drawing.Color.DarkRed
                Case SERIES_COLOR_SOURCE.FORCE_GREEN
                    theColor = Drawing.Color.Green
                Case SERIES_COLOR_SOURCE.FORCE_MIDNIGHT_BLUE
                    theColor = Drawing.Color.MidnightBlue
                Case SERIES_COLOR_SOURCE.FORCE_ORANGE
                    theColor = Drawing.Color.Orange
                Case SERIES_COLOR_SOURCE.FORCE_RED
                    theColor = Drawing.Color.Red
                Case SERIES_COLOR_SOURCE.FORCE_TAN
                    theColor = Drawing.Color.Tan
                Case SERIES_COLOR_SOURCE.FORCE_LIME
                    theColor = Drawing.Color.LimeGreen

                Case SERIES_COLOR_SOURCE.LINE_TEMPLATE_SETTING
                    If ViewTemplate Is Nothing OrElse ViewTemplate.AllArrowHeadViewTemplates Is Nothing Then
                        theColor = Drawing.Color.Black
                    Else
                        ' The bounds check above only covers seriesColorSource, so
                        ' seriesLineTemplates must be at least as long for the same index.
                        ' AddSeriesDefinition keeps the two lists the same length.
                        theColor = ViewTemplate.AllLineViewTemplates.ItemByKey(seriesLineTemplates(index)).LineStroke.LineColor
                    End If
            End Select
            Return theColor
        End Function
        ''' <summary>
        ''' Returns the name of the category whose unit text, in the model's unit system and time
        ''' unit, equals unit ignoring case. It returns an empty string when there is no model or
        ''' data source, when unit is blank, or when nothing matches.
        ''' </summary>
        Public Shared Function IdUnitCategary(ByVal unit As String, ByVal theModel As SYMENIA.Model.LanroRenModel) As String
            If theModel Is Nothing OrElse theModel.svFEModelDataSource Is Nothing Then
                Return ("")
            End If
            ' The trim applies only to this blank test. The comparison below uses unit as given,
            ' so " kPa" does not match "kPa".
            If unit Is Nothing OrElse unit.Trim = "" Then
                Return ""
            End If
            ' The first match wins. If two categories give the same unit text, the earlier entry
            ' is returned, so reordering this list can change results.
            Dim unitCategoryList() As String =
            {"length",
            "time",
            "hc",
            "velocity",
            "heatsink",
            "airsink",
            "unitsink",
            "fluxperarea",
            "flux",
            "hyddisp",
            "conductivity",
            "resistanceperarea",
            "resistance",
            "performance",
            "ugs",
            "radiation",
            "tsb",
            "diffusion",
            "inversetime",
            "dv",
            "massflux",
            "viscosity",
            "kVT",
            "gravity_anytimeunits",
            "gravity_comparison",
            "meltfactor",
            "convection",
            "stress",
            "pressure",
            "inversestress",
            "force",
            "area",
            "volume",
            "concentration",
            "inverseconcentration",
            "mass",
            "density",
            "unitweight",
            "temperature",
            "vhc",
            "heatfusion",
            "massspecificheat",
            "volspecificheat",
            "wa",
            "a",
            "gradient",
            "thermalexpansion",
            "gravity_seconds",
            "tensile",
            "reversedensity",
            "adsorption"}
            ' With 51 categories in the list, a unit that matches none of them costs 51 GetUnits
            ' calls.
            For i As Integer = 0 To unitCategoryList.Length - 1
                ' GetUnits is called once for each category on every call, using the model's
                ' current unit type and time unit.
                If unit.ToUpper = SYMENIA.SVSFEModels.GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID,
                                                              theModel.svFEModelDataSource.GetUnitType(),
                                                              theModel.svFEModelDataSource.GetTimeUnit(),
                                                              unitCategoryList(i), "").ToUpper Then
                    ' The name is returned exactly as written in the list, so "kVT" keeps its
                    ' mixed case even though the unit match ignores case.
                    Return unitCategoryList(i)
                End If
            Next
            Return ""
        End Function
    End Class

End Namespace
