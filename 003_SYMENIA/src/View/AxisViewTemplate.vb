' Holds the drawing settings for one graph axis: where labels go and how they are formatted, where
' ticks sit and how long they are, how many intervals there are, whether the title, units and
' arrowhead appear, and integer keys that point into separate line, font and arrowhead template
' lists. Every constructor first loads the class defaults and then overwrites chosen fields,
' either from its parameters or, in the copying constructors, from another instance through
' MemberCopy. Property setters store a value only when it differs and then call
' MarkAsNeedingSaving. HasDefaultSettings, ApplyDefaultSettings, operator = and MemberCopy all
' walk the same field list, so a new field has to be added to each of them and to every
' constructor. FixInvalidKeyReferences replaces keys that are missing from the supplied template
' lists.
Namespace View
''' <summary>
''' Key, Name, MarkAsNeedingSaving, the base MemberCopy and the base equality operator all come from
''' TemplateBase. Because the class is Serializable, every instance field is stored with the object,
''' and that includes the per-instance default base date declared below.
''' </summary>
<Serializable()> Public Class AxisViewTemplate
	Inherits TemplateBase


#Region "Constants"

	Private Const DEFAULT_CROSS_POSITION2D As Double = 0.0
	Private Const DEFAULT_CROSS_POSITION3D1 As Double = 0.0
	Private Const DEFAULT_CROSS_POSITION3D2 As Double = 0.0

	Private Const DEFAULT_AUTO_LABELS As Boolean = True
	Private Const DEFAULT_LABEL_OFFSET As Integer = 2
	Private Const DEFAULT_LABEL_POSITION As LABEL_POSITION = LABEL_POSITION.OUTSIDE
	Private Const DEFAULT_LABEL_FORMAT As SYMENIAGraphTemplate.LABEL_FORMAT = SYMENIAGraphTemplate.LABEL_FORMAT.AUTONUMBER
	Private Const DEFAULT_LABEL_DECIMAL_PLACES As Integer = 1
	''' <summary>
	''' This cannot be a Const because Date.Today is not a constant expression, so it is an instance
	''' field. It is evaluated each time an instance is created, before the constructor body runs.
	''' An instance created on one day therefore keeps that day as its default base date, both for
	''' HasDefaultSettings and for ApplyDefaultSettings.
	''' </summary>
	Private DEFAULT_LABEL_BASE_DATE As Date = Date.Today

	Private Const DEFAULT_MAJOR_TICK_POSITION As TICK_POSITION = TICK_POSITION.CROSS
	Private Const DEFAULT_MINOR_TICK_POSITION As TICK_POSITION = TICK_POSITION.INSIDE

	Private Const DEFAULT_MAJOR_TICK_LENGTH As Integer = 6
	Private Const DEFAULT_MINOR_TICK_LENGTH As Integer = 3

	Private Const DEFAULT_MAJOR_INTERVALS As Integer = 10
	Private Const DEFAULT_MINOR_INTERVALS As Integer = 10

	''' <summary>
	''' These three line keys, and the font and arrowhead keys below, are keys into other template
	''' lists. FixInvalidKeyReferences falls back to them when a stored key is missing and no
	''' default template is passed in.
	''' </summary>
	Private Const DEFAULT_AXIS_LINE_KEY As Integer = 171
	Private Const DEFAULT_MAJOR_TICK_LINE_KEY As Integer = 164
	Private Const DEFAULT_MINOR_TICK_LINE_KEY As Integer = 165

	Private Const DEFAULT_SHOW_TITLE As Boolean = True
	Private Const DEFAULT_SHOW_UNITS As Boolean = True

	Private Const DEFAULT_TITLE_FONT_KEY As Integer = 160
	Private Const DEFAULT_LABEL_FONT_KEY As Integer = 161

	Private Const DEFAULT_ARROWHEAD_LENGTH As Integer = 50
	Private Const DEFAULT_ARROWHEAD_KEY As Integer = 162
	Private Const DEFAULT_SHOW_ARROWHEAD As Boolean = True

	''' <summary>
	''' No explicit values are given, so the members are numbered 0 to 3 in declaration order.
	''' Inserting a member anywhere but the end renumbers the members that follow it.
	''' </summary>
	<Serializable()> Public Enum TICK_POSITION
        NONE
        INSIDE
        OUTSIDE
        CROSS
    End Enum

    ''' <summary>
    ''' This enum is also numbered implicitly, 0 to 2, so the same rule about reordering applies
    ''' here.
    ''' </summary>
    <Serializable()> Public Enum LABEL_POSITION
        NONE
        INSIDE
        OUTSIDE
    End Enum

	Private Const DEFAULT_VERTICAL_TITLE As Boolean = False
	Private Const DEFAULT_VERTICAL_LABELS As Boolean = False

#End Region

#Region "Members"

	''' <summary>
	''' This is False after any constructor that takes an explicit label format, even when that
	''' format matches the default one.
	''' </summary>
	Private _autoLabels As Boolean
    Private _labelOffset As Integer
    Private _labelPosition As LABEL_POSITION
    Private _labelFormat As SYMENIAGraphTemplate.LABEL_FORMAT
    Private _labelDecimalPlaces As Integer
    ''' <summary>
    ''' It is compared with Date.Compare in the setter, in HasDefaultSettings and in operator =, so
    ''' two values are equal only when their ticks match.
    ''' </summary>
    Private _labelBaseDate As Date
    Private _majorTickPosition As TICK_POSITION
    Private _minorTickPosition As TICK_POSITION
    Private _majorTickLength As Integer
    Private _minorTickLength As Integer
    ''' <summary>
    ''' No constructor or setter checks the range here, so zero or negative counts are stored
    ''' exactly as given.
    ''' </summary>
    Private _majorIntervals As Integer
    Private _minorIntervals As Integer
    ''' <summary>
    ''' This key and both tick line keys are checked against the same LineViewTemplateList in
    ''' FixInvalidKeyReferences.
    ''' </summary>
    Private _axisLineKey As Integer
    Private _majorTickLineKey As Integer
    Private _minorTickLineKey As Integer
    Private _showTitle As Boolean
    Private _showUnits As Boolean
    ''' <summary>
    ''' Both font keys are checked against the FontViewTemplateList in FixInvalidKeyReferences.
    ''' </summary>
    Private _titleFontKey As Integer
    Private _labelFontKey As Integer
    Private _arrowHeadLength As Integer
    ''' <summary>
    ''' Only this key is checked against the arrowhead list. The arrowhead length next to it is a
    ''' plain number and is never repaired.
    ''' </summary>
    Private _arrowHeadKey As Integer
    Private _showArrowHead As Boolean
    Private _verticalTitle As Boolean
    Private _verticalLabels As Boolean

#End Region

#Region "Constructors"


    ''' <summary>
    ''' No base constructor is named, so TemplateBase's parameterless constructor runs implicitly
    ''' and the inherited members keep whatever values it gives them.
    ''' </summary>
    Sub New()

		_autoLabels = DEFAULT_AUTO_LABELS
		_labelOffset = DEFAULT_LABEL_OFFSET
		_labelPosition = DEFAULT_LABEL_POSITION
		_labelFormat = DEFAULT_LABEL_FORMAT
		_labelDecimalPlaces = DEFAULT_LABEL_DECIMAL_PLACES
		_labelBaseDate = DEFAULT_LABEL_BASE_DATE
		_majorTickPosition = DEFAULT_MAJOR_TICK_POSITION
		_minorTickPosition = DEFAULT_MINOR_TICK_POSITION
		_majorTickLength = DEFAULT_MAJOR_TICK_LENGTH
		_minorTickLength = DEFAULT_MINOR_TICK_LENGTH
		_majorIntervals = DEFAULT_MAJOR_INTERVALS
		_minorIntervals = DEFAULT_MINOR_INTERVALS
		_axisLineKey = DEFAULT_AXIS_LINE_KEY
		_majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY
		_minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY
		_showTitle = DEFAULT_SHOW_TITLE
		_showUnits = DEFAULT_SHOW_UNITS
		_titleFontKey = DEFAULT_TITLE_FONT_KEY
		_labelFontKey = DEFAULT_LABEL_FONT_KEY
		_arrowHeadLength = DEFAULT_ARROWHEAD_LENGTH
		_arrowHeadKey = DEFAULT_ARROWHEAD_KEY
		_showArrowHead = DEFAULT_SHOW_ARROWHEAD
		_verticalTitle = DEFAULT_VERTICAL_TITLE
		_verticalLabels = DEFAULT_VERTICAL_LABELS

	End Sub

	''' <summary>
	''' The product array and axisKey go to the base constructor, and every axis-specific field
	''' takes its default value.
	''' </summary>
	Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal axisKey As Integer)
        MyBase.New(product, axisKey)

		_autoLabels = DEFAULT_AUTO_LABELS
		_labelOffset = DEFAULT_LABEL_OFFSET
		_labelPosition = DEFAULT_LABEL_POSITION
		_labelFormat = DEFAULT_LABEL_FORMAT
		_labelDecimalPlaces = DEFAULT_LABEL_DECIMAL_PLACES
		_labelBaseDate = DEFAULT_LABEL_BASE_DATE
		_majorTickPosition = DEFAULT_MAJOR_TICK_POSITION
		_minorTickPosition = DEFAULT_MINOR_TICK_POSITION
		_majorTickLength = DEFAULT_MAJOR_TICK_LENGTH
		_minorTickLength = DEFAULT_MINOR_TICK_LENGTH
		_majorIntervals = DEFAULT_MAJOR_INTERVALS
		_minorIntervals = DEFAULT_MINOR_INTERVALS
		_axisLineKey = DEFAULT_AXIS_LINE_KEY
		_majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY
		_minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY
		_showTitle = DEFAULT_SHOW_TITLE
		_showUnits = DEFAULT_SHOW_UNITS
		_titleFontKey = DEFAULT_TITLE_FONT_KEY
		_labelFontKey = DEFAULT_LABEL_FONT_KEY
		_arrowHeadLength = DEFAULT_ARROWHEAD_LENGTH
		_arrowHeadKey = DEFAULT_ARROWHEAD_KEY
		_showArrowHead = DEFAULT_SHOW_ARROWHEAD
		_verticalTitle = DEFAULT_VERTICAL_TITLE
		_verticalLabels = DEFAULT_VERTICAL_LABELS

	End Sub

	''' <summary>
	''' This works like the previous overload, and the name is also passed through to the base
	''' constructor.
	''' </summary>
	Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal axisKey As Integer, ByVal name As String)
        MyBase.New(product, axisKey, name)

		_autoLabels = DEFAULT_AUTO_LABELS
		_labelOffset = DEFAULT_LABEL_OFFSET
		_labelPosition = DEFAULT_LABEL_POSITION
		_labelFormat = DEFAULT_LABEL_FORMAT
		_labelDecimalPlaces = DEFAULT_LABEL_DECIMAL_PLACES
		_labelBaseDate = DEFAULT_LABEL_BASE_DATE
		_majorTickPosition = DEFAULT_MAJOR_TICK_POSITION
		_minorTickPosition = DEFAULT_MINOR_TICK_POSITION
		_majorTickLength = DEFAULT_MAJOR_TICK_LENGTH
		_minorTickLength = DEFAULT_MINOR_TICK_LENGTH
		_majorIntervals = DEFAULT_MAJOR_INTERVALS
		_minorIntervals = DEFAULT_MINOR_INTERVALS
		_axisLineKey = DEFAULT_AXIS_LINE_KEY
		_majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY
		_minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY
		_showTitle = DEFAULT_SHOW_TITLE
		_showUnits = DEFAULT_SHOW_UNITS
		_titleFontKey = DEFAULT_TITLE_FONT_KEY
		_labelFontKey = DEFAULT_LABEL_FONT_KEY
		_arrowHeadLength = DEFAULT_ARROWHEAD_LENGTH
		_arrowHeadKey = DEFAULT_ARROWHEAD_KEY
		_showArrowHead = DEFAULT_SHOW_ARROWHEAD
		_verticalTitle = DEFAULT_VERTICAL_TITLE
		_verticalLabels = DEFAULT_VERTICAL_LABELS

	End Sub

	''' <summary>
	''' The full default block runs first, and then the five keys are overwritten. Every field that
	''' is not passed in therefore keeps its default value.
	''' </summary>
	Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal axisKey As Integer, ByVal name As String, ByVal axisLineKey As Integer, ByVal majorTickLineKey As Integer, ByVal minorTickLineKey As Integer, ByVal titleFontKey As Integer, ByVal labelFontKey As Integer)
        MyBase.New(product, axisKey, name)

		_autoLabels = DEFAULT_AUTO_LABELS
		_labelOffset = DEFAULT_LABEL_OFFSET
		_labelPosition = DEFAULT_LABEL_POSITION
		_labelFormat = DEFAULT_LABEL_FORMAT
		_labelDecimalPlaces = DEFAULT_LABEL_DECIMAL_PLACES
		_labelBaseDate = DEFAULT_LABEL_BASE_DATE
		_majorTickPosition = DEFAULT_MAJOR_TICK_POSITION
		_minorTickPosition = DEFAULT_MINOR_TICK_POSITION
		_majorTickLength = DEFAULT_MAJOR_TICK_LENGTH
		_minorTickLength = DEFAULT_MINOR_TICK_LENGTH
		_majorIntervals = DEFAULT_MAJOR_INTERVALS
		_minorIntervals = DEFAULT_MINOR_INTERVALS
		_axisLineKey = DEFAULT_AXIS_LINE_KEY
		_majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY
		_minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY
		_showTitle = DEFAULT_SHOW_TITLE
		_showUnits = DEFAULT_SHOW_UNITS
		_titleFontKey = DEFAULT_TITLE_FONT_KEY
		_labelFontKey = DEFAULT_LABEL_FONT_KEY
		_arrowHeadLength = DEFAULT_ARROWHEAD_LENGTH
		_arrowHeadKey = DEFAULT_ARROWHEAD_KEY
		_showArrowHead = DEFAULT_SHOW_ARROWHEAD
		_verticalTitle = DEFAULT_VERTICAL_TITLE
		_verticalLabels = DEFAULT_VERTICAL_LABELS

		' These assignments must stay after the default block. If they were moved above it, the
		' default block would replace the caller's keys.
		_axisLineKey = axisLineKey
        _majorTickLineKey = majorTickLineKey
        _minorTickLineKey = minorTickLineKey
        _titleFontKey = titleFontKey
        _labelFontKey = labelFontKey

	End Sub

	''' <summary>
	''' This adds majorIntervals to the previous overload. The count is applied after the defaults
	''' and replaces DEFAULT_MAJOR_INTERVALS.
	''' </summary>
	Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal axisKey As Integer, ByVal name As String, ByVal axisLineKey As Integer, ByVal majorTickLineKey As Integer, ByVal minorTickLineKey As Integer, ByVal titleFontKey As Integer, ByVal labelFontKey As Integer, ByVal majorIntervals As Integer)
        MyBase.New(product, axisKey, name)

		_autoLabels = DEFAULT_AUTO_LABELS
		_labelOffset = DEFAULT_LABEL_OFFSET
		_labelPosition = DEFAULT_LABEL_POSITION
		_labelFormat = DEFAULT_LABEL_FORMAT
		_labelDecimalPlaces = DEFAULT_LABEL_DECIMAL_PLACES
		_labelBaseDate = DEFAULT_LABEL_BASE_DATE
		_majorTickPosition = DEFAULT_MAJOR_TICK_POSITION
		_minorTickPosition = DEFAULT_MINOR_TICK_POSITION
		_majorTickLength = DEFAULT_MAJOR_TICK_LENGTH
		_minorTickLength = DEFAULT_MINOR_TICK_LENGTH
		_majorIntervals = DEFAULT_MAJOR_INTERVALS
		_minorIntervals = DEFAULT_MINOR_INTERVALS
		_axisLineKey = DEFAULT_AXIS_LINE_KEY
		_majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY
		_minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY
		_showTitle = DEFAULT_SHOW_TITLE
		_showUnits = DEFAULT_SHOW_UNITS
		_titleFontKey = DEFAULT_TITLE_FONT_KEY
		_labelFontKey = DEFAULT_LABEL_FONT_KEY
		_arrowHeadLength = DEFAULT_ARROWHEAD_LENGTH
		_arrowHeadKey = DEFAULT_ARROWHEAD_KEY
		_showArrowHead = DEFAULT_SHOW_ARROWHEAD
		_verticalTitle = DEFAULT_VERTICAL_TITLE
		_verticalLabels = DEFAULT_VERTICAL_LABELS

		_axisLineKey = axisLineKey
        _majorTickLineKey = majorTickLineKey
        _minorTickLineKey = minorTickLineKey
        _titleFontKey = titleFontKey
        _labelFontKey = labelFontKey
        _majorIntervals = majorIntervals

	End Sub

	''' <summary>
	''' This adds minorIntervals in the same way, so both interval counts come from the caller.
	''' </summary>
	Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal axisKey As Integer, ByVal name As String, ByVal axisLineKey As Integer, ByVal majorTickLineKey As Integer, ByVal minorTickLineKey As Integer, ByVal titleFontKey As Integer, ByVal labelFontKey As Integer, ByVal majorIntervals As Integer, ByVal minorIntervals As Integer)
        MyBase.New(product, axisKey, name)

		_autoLabels = DEFAULT_AUTO_LABELS
		_labelOffset = DEFAULT_LABEL_OFFSET
		_labelPosition = DEFAULT_LABEL_POSITION
		_labelFormat = DEFAULT_LABEL_FORMAT
		_labelDecimalPlaces = DEFAULT_LABEL_DECIMAL_PLACES
		_labelBaseDate = DEFAULT_LABEL_BASE_DATE
		_majorTickPosition = DEFAULT_MAJOR_TICK_POSITION
		_minorTickPosition = DEFAULT_MINOR_TICK_POSITION
		_majorTickLength = DEFAULT_MAJOR_TICK_LENGTH
		_minorTickLength = DEFAULT_MINOR_TICK_LENGTH
		_majorIntervals = DEFAULT_MAJOR_INTERVALS
		_minorIntervals = DEFAULT_MINOR_INTERVALS
		_axisLineKey = DEFAULT_AXIS_LINE_KEY
		_majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY
		_minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY
		_showTitle = DEFAULT_SHOW_TITLE
		_showUnits = DEFAULT_SHOW_UNITS
		_titleFontKey = DEFAULT_TITLE_FONT_KEY
		_labelFontKey = DEFAULT_LABEL_FONT_KEY
		_arrowHeadLength = DEFAULT_ARROWHEAD_LENGTH
		_arrowHeadKey = DEFAULT_ARROWHEAD_KEY
		_showArrowHead = DEFAULT_SHOW_ARROWHEAD
		_verticalTitle = DEFAULT_VERTICAL_TITLE
		_verticalLabels = DEFAULT_VERTICAL_LABELS

		_axisLineKey = axisLineKey
        _majorTickLineKey = majorTickLineKey
        _minorTickLineKey = minorTickLineKey
        _titleFontKey = titleFontKey
        _labelFontKey = labelFontKey
        _majorIntervals = majorIntervals
        _minorIntervals = minorIntervals

	End Sub

    ''' <summary>
    ''' Along with the keys and interval counts, the caller supplies the label format and the number
    ''' of decimal places.
    ''' </summary>
    Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal axisKey As Integer, ByVal name As String, ByVal axisLineKey As Integer, ByVal majorTickLineKey As Integer, ByVal minorTickLineKey As Integer, ByVal titleFontKey As Integer, ByVal labelFontKey As Integer, ByVal majorIntervals As Integer, ByVal minorIntervals As Integer, ByVal labelFormat As SYMENIAGraphTemplate.LABEL_FORMAT, ByVal labelDecimalPlaces As Integer)
        MyBase.New(product, axisKey, name)

        _autoLabels = DEFAULT_AUTO_LABELS
        _labelOffset = DEFAULT_LABEL_OFFSET
        _labelPosition = DEFAULT_LABEL_POSITION
        _labelFormat = DEFAULT_LABEL_FORMAT
        _labelDecimalPlaces = DEFAULT_LABEL_DECIMAL_PLACES
        _labelBaseDate = DEFAULT_LABEL_BASE_DATE
        _majorTickPosition = DEFAULT_MAJOR_TICK_POSITION
		_minorTickPosition = DEFAULT_MINOR_TICK_POSITION
		_majorTickLength = DEFAULT_MAJOR_TICK_LENGTH
		_minorTickLength = DEFAULT_MINOR_TICK_LENGTH
		_majorIntervals = DEFAULT_MAJOR_INTERVALS
		_minorIntervals = DEFAULT_MINOR_INTERVALS
		_axisLineKey = DEFAULT_AXIS_LINE_KEY
		_majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY
		_minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY
		_showTitle = DEFAULT_SHOW_TITLE
		_showUnits = DEFAULT_SHOW_UNITS
		_titleFontKey = DEFAULT_TITLE_FONT_KEY
		_labelFontKey = DEFAULT_LABEL_FONT_KEY
		_arrowHeadLength = DEFAULT_ARROWHEAD_LENGTH
		_arrowHeadKey = DEFAULT_ARROWHEAD_KEY
		_showArrowHead = DEFAULT_SHOW_ARROWHEAD
		_verticalTitle = DEFAULT_VERTICAL_TITLE
		_verticalLabels = DEFAULT_VERTICAL_LABELS

		_axisLineKey = axisLineKey
        _majorTickLineKey = majorTickLineKey
        _minorTickLineKey = minorTickLineKey
        _titleFontKey = titleFontKey
        _labelFontKey = labelFontKey
        _majorIntervals = majorIntervals
        _minorIntervals = minorIntervals

		' Supplying a format always turns automatic labels off. For example, passing AUTONUMBER
		' with 1 decimal place and every other value at its default still makes HasDefaultSettings
		' return False, because _autoLabels is now False.
		_autoLabels = False
		_labelFormat = labelFormat
		_labelDecimalPlaces = labelDecimalPlaces

	End Sub

	Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal axisKey As Integer, ByVal name As String, ByVal axisLineKey As Integer, ByVal majorTickLineKey As Integer, ByVal minorTickLineKey As Integer, ByVal titleFontKey As Integer, ByVal labelFontKey As Integer, ByVal majorIntervals As Integer, ByVal minorIntervals As Integer, ByVal crossPosition2D As Double, ByVal crossPosition3D1 As Double, ByVal crossPosition3D2 As Double)
        MyBase.New(product, axisKey, name)

		_autoLabels = DEFAULT_AUTO_LABELS
		_labelOffset = DEFAULT_LABEL_OFFSET
		_labelPosition = DEFAULT_LABEL_POSITION
		_labelFormat = DEFAULT_LABEL_FORMAT
		_labelDecimalPlaces = DEFAULT_LABEL_DECIMAL_PLACES
		_labelBaseDate = DEFAULT_LABEL_BASE_DATE
		_majorTickPosition = DEFAULT_MAJOR_TICK_POSITION
		_minorTickPosition = DEFAULT_MINOR_TICK_POSITION
		_majorTickLength = DEFAULT_MAJOR_TICK_LENGTH
		_minorTickLength = DEFAULT_MINOR_TICK_LENGTH
		_majorIntervals = DEFAULT_MAJOR_INTERVALS
		_minorIntervals = DEFAULT_MINOR_INTERVALS
		_axisLineKey = DEFAULT_AXIS_LINE_KEY
		_majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY
		_minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY
		_showTitle = DEFAULT_SHOW_TITLE
		_showUnits = DEFAULT_SHOW_UNITS
		_titleFontKey = DEFAULT_TITLE_FONT_KEY
		_labelFontKey = DEFAULT_LABEL_FONT_KEY
		_arrowHeadLength = DEFAULT_ARROWHEAD_LENGTH
		_arrowHeadKey = DEFAULT_ARROWHEAD_KEY
		_showArrowHead = DEFAULT_SHOW_ARROWHEAD
		_verticalTitle = DEFAULT_VERTICAL_TITLE
		_verticalLabels = DEFAULT_VERTICAL_LABELS

		_axisLineKey = axisLineKey
        _majorTickLineKey = majorTickLineKey
        _minorTickLineKey = minorTickLineKey
        _titleFontKey = titleFontKey
        _labelFontKey = labelFontKey
        _majorIntervals = majorIntervals
        _minorIntervals = minorIntervals

	End Sub

	Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal axisKey As Integer, ByVal name As String, ByVal axisLineKey As Integer, ByVal majorTickLineKey As Integer, ByVal minorTickLineKey As Integer, ByVal titleFontKey As Integer, ByVal labelFontKey As Integer, ByVal majorIntervals As Integer, ByVal minorIntervals As Integer, ByVal labelFormat As SYMENIAGraphTemplate.LABEL_FORMAT, ByVal labelDecimalPlaces As Integer, ByVal crossPosition2D As Double, ByVal crossPosition3D1 As Double, ByVal crossPosition3D2 As Double)
        MyBase.New(product, axisKey, name)

        _autoLabels = DEFAULT_AUTO_LABELS
        _labelOffset = DEFAULT_LABEL_OFFSET
        _labelPosition = DEFAULT_LABEL_POSITION
        _labelFormat = DEFAULT_LABEL_FORMAT
        _labelDecimalPlaces = DEFAULT_LABEL_DECIMAL_PLACES
        _labelBaseDate = DEFAULT_LABEL_BASE_DATE
        _majorTickPosition = DEFAULT_MAJOR_TICK_POSITION
		_minorTickPosition = DEFAULT_MINOR_TICK_POSITION
		_majorTickLength = DEFAULT_MAJOR_TICK_LENGTH
		_minorTickLength = DEFAULT_MINOR_TICK_LENGTH
		_majorIntervals = DEFAULT_MAJOR_INTERVALS
		_minorIntervals = DEFAULT_MINOR_INTERVALS
		_axisLineKey = DEFAULT_AXIS_LINE_KEY
		_majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY
		_minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY
		_showTitle = DEFAULT_SHOW_TITLE
		_showUnits = DEFAULT_SHOW_UNITS
		_titleFontKey = DEFAULT_TITLE_FONT_KEY
		_labelFontKey = DEFAULT_LABEL_FONT_KEY
		_arrowHeadLength = DEFAULT_ARROWHEAD_LENGTH
		_arrowHeadKey = DEFAULT_ARROWHEAD_KEY
		_showArrowHead = DEFAULT_SHOW_ARROWHEAD
		_verticalTitle = DEFAULT_VERTICAL_TITLE
		_verticalLabels = DEFAULT_VERTICAL_LABELS

		_axisLineKey = axisLineKey
        _majorTickLineKey = majorTickLineKey
        _minorTickLineKey = minorTickLineKey
        _titleFontKey = titleFontKey
        _labelFontKey = labelFontKey
        _majorIntervals = majorIntervals
        _minorIntervals = minorIntervals

		_autoLabels = False
		_labelFormat = labelFormat
		_labelDecimalPlaces = labelDecimalPlaces

	End Sub

	''' <summary>
	''' The base is built by its parameterless constructor, and the defaults are loaded so that
	''' every field has a value before the copy runs.
	''' </summary>
	Sub New(ByVal s As AxisViewTemplate)

		_autoLabels = DEFAULT_AUTO_LABELS
		_labelOffset = DEFAULT_LABEL_OFFSET
		_labelPosition = DEFAULT_LABEL_POSITION
		_labelFormat = DEFAULT_LABEL_FORMAT
		_labelDecimalPlaces = DEFAULT_LABEL_DECIMAL_PLACES
		_labelBaseDate = DEFAULT_LABEL_BASE_DATE
		_majorTickPosition = DEFAULT_MAJOR_TICK_POSITION
		_minorTickPosition = DEFAULT_MINOR_TICK_POSITION
		_majorTickLength = DEFAULT_MAJOR_TICK_LENGTH
		_minorTickLength = DEFAULT_MINOR_TICK_LENGTH
		_majorIntervals = DEFAULT_MAJOR_INTERVALS
		_minorIntervals = DEFAULT_MINOR_INTERVALS
		_axisLineKey = DEFAULT_AXIS_LINE_KEY
		_majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY
		_minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY
		_showTitle = DEFAULT_SHOW_TITLE
		_showUnits = DEFAULT_SHOW_UNITS
		_titleFontKey = DEFAULT_TITLE_FONT_KEY
		_labelFontKey = DEFAULT_LABEL_FONT_KEY
		_arrowHeadLength = DEFAULT_ARROWHEAD_LENGTH
		_arrowHeadKey = DEFAULT_ARROWHEAD_KEY
		_showArrowHead = DEFAULT_SHOW_ARROWHEAD
		_verticalTitle = DEFAULT_VERTICAL_TITLE
		_verticalLabels = DEFAULT_VERTICAL_LABELS

		' MemberCopy replaces both the inherited members and all axis fields with those of s, so
		' none of the defaults assigned above survive.
		MemberCopy(s)

	End Sub

	''' <summary>
	''' This makes a copy of s that carries a different key.
	''' </summary>
	Sub New(ByVal axisKey As Integer, ByVal s As AxisViewTemplate)

		_autoLabels = DEFAULT_AUTO_LABELS
		_labelOffset = DEFAULT_LABEL_OFFSET
		_labelPosition = DEFAULT_LABEL_POSITION
		_labelFormat = DEFAULT_LABEL_FORMAT
		_labelDecimalPlaces = DEFAULT_LABEL_DECIMAL_PLACES
		_labelBaseDate = DEFAULT_LABEL_BASE_DATE
		_majorTickPosition = DEFAULT_MAJOR_TICK_POSITION
		_minorTickPosition = DEFAULT_MINOR_TICK_POSITION
		_majorTickLength = DEFAULT_MAJOR_TICK_LENGTH
		_minorTickLength = DEFAULT_MINOR_TICK_LENGTH
		_majorIntervals = DEFAULT_MAJOR_INTERVALS
		_minorIntervals = DEFAULT_MINOR_INTERVALS
		_axisLineKey = DEFAULT_AXIS_LINE_KEY
		_majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY
		_minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY
		_showTitle = DEFAULT_SHOW_TITLE
		_showUnits = DEFAULT_SHOW_UNITS
		_titleFontKey = DEFAULT_TITLE_FONT_KEY
		_labelFontKey = DEFAULT_LABEL_FONT_KEY
		_arrowHeadLength = DEFAULT_ARROWHEAD_LENGTH
		_arrowHeadKey = DEFAULT_ARROWHEAD_KEY
		_showArrowHead = DEFAULT_SHOW_ARROWHEAD
		_verticalTitle = DEFAULT_VERTICAL_TITLE
		_verticalLabels = DEFAULT_VERTICAL_LABELS

		MemberCopy(s)
		' The key is set after MemberCopy because MemberCopy copies the base members, including
		' s's key. Swapping these two lines would leave the copy with s's key.
		Me.Key = axisKey

	End Sub

	''' <summary>
	''' This makes a copy of s with its own key and name. Both are assigned after MemberCopy for the
	''' same reason as in the overload above.
	''' </summary>
	Sub New(ByVal axisKey As Integer, ByVal name As String, ByVal s As AxisViewTemplate)

		_autoLabels = DEFAULT_AUTO_LABELS
		_labelOffset = DEFAULT_LABEL_OFFSET
		_labelPosition = DEFAULT_LABEL_POSITION
		_labelFormat = DEFAULT_LABEL_FORMAT
		_labelDecimalPlaces = DEFAULT_LABEL_DECIMAL_PLACES
		_labelBaseDate = DEFAULT_LABEL_BASE_DATE
		_majorTickPosition = DEFAULT_MAJOR_TICK_POSITION
		_minorTickPosition = DEFAULT_MINOR_TICK_POSITION
		_majorTickLength = DEFAULT_MAJOR_TICK_LENGTH
		_minorTickLength = DEFAULT_MINOR_TICK_LENGTH
		_majorIntervals = DEFAULT_MAJOR_INTERVALS
		_minorIntervals = DEFAULT_MINOR_INTERVALS
		_axisLineKey = DEFAULT_AXIS_LINE_KEY
		_majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY
		_minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY
		_showTitle = DEFAULT_SHOW_TITLE
		_showUnits = DEFAULT_SHOW_UNITS
		_titleFontKey = DEFAULT_TITLE_FONT_KEY
		_labelFontKey = DEFAULT_LABEL_FONT_KEY
		_arrowHeadLength = DEFAULT_ARROWHEAD_LENGTH
		_arrowHeadKey = DEFAULT_ARROWHEAD_KEY
		_showArrowHead = DEFAULT_SHOW_ARROWHEAD
		_verticalTitle = DEFAULT_VERTICAL_TITLE
		_verticalLabels = DEFAULT_VERTICAL_LABELS

		MemberCopy(s)
		Me.Key = axisKey
		Me.Name = name

	End Sub

#End Region

#Region "Overrides"

	Public Overrides Function ToString() As String
        ' The result is the quoted name, the key, and then the title and label font keys. For
        ' example, a template named Axis with key 3 and the default font keys gives "Axis" 3, 160
        ' 161.
        Return String.Format("""{0}"" {1}, {2} {3}", Name, Key, _titleFontKey.ToString(), _labelFontKey.ToString())
    End Function

#End Region

#Region "Properties"


	''' <summary>
	''' Every property setter below follows the same pattern: compare, store only when different,
	''' then call MarkAsNeedingSaving.
	''' </summary>
	Public Property AutoLabels() As Boolean
        Get
            Return _autoLabels
        End Get
        Set(ByVal value As Boolean)
            ' Comparing first means that assigning the current value leaves the template's saving
            ' state untouched.
            If (_autoLabels <> value) Then
                _autoLabels = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


	Public Property LabelOffset() As Integer
        Get
            Return _labelOffset
        End Get
        Set(ByVal value As Integer)
            If (_labelOffset <> value) Then
                _labelOffset = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


	Public Property LabelPosition() As LABEL_POSITION
		Get
			Return _labelPosition
		End Get
		Set(ByVal value As LABEL_POSITION)
			If (_labelPosition <> value) Then
				_labelPosition = value
				MarkAsNeedingSaving()
			End If
		End Set
	End Property

	Public Property LabelFormat() As SYMENIAGraphTemplate.LABEL_FORMAT
		Get
			Return _labelFormat
		End Get
		Set(ByVal value As SYMENIAGraphTemplate.LABEL_FORMAT)
			If (_labelFormat <> value) Then
				_labelFormat = value
				MarkAsNeedingSaving()
			End If
		End Set
	End Property

	Public Property LabelDecimalPlaces() As Integer
		Get
			Return _labelDecimalPlaces
		End Get
		Set(ByVal value As Integer)
			If (_labelDecimalPlaces <> value) Then
				_labelDecimalPlaces = value
				MarkAsNeedingSaving()
			End If
		End Set
	End Property

	Public Property LabelBaseDate() As Date
		Get
			Return _labelBaseDate
		End Get
		Set(ByVal value As Date)
			' Date.Compare returns 0 only when the two values have the same ticks. A time of day
			' different from the stored one therefore counts as a change and marks the template.
			If Date.Compare(_labelBaseDate, value) <> 0 Then
				_labelBaseDate = value
				MarkAsNeedingSaving()
			End If
		End Set
	End Property

	Public Property MajorTickPosition() As TICK_POSITION
		Get
			Return _majorTickPosition
		End Get
		Set(ByVal value As TICK_POSITION)
			If (_majorTickPosition <> value) Then
				_majorTickPosition = value
				MarkAsNeedingSaving()
			End If
		End Set
	End Property

	Public Property MinorTickPosition() As TICK_POSITION
		Get
			Return _minorTickPosition
		End Get
		Set(ByVal value As TICK_POSITION)
			If (_minorTickPosition <> value) Then
				_minorTickPosition = value
				MarkAsNeedingSaving()
			End If
		End Set
	End Property

	Public Property MajorTickLength() As Integer
        Get
            Return _majorTickLength
        End Get
        Set(ByVal value As Integer)
            If (_majorTickLength <> value) Then
                _majorTickLength = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


	Public Property MinorTickLength() As Integer
        Get
            Return _minorTickLength
        End Get
        Set(ByVal value As Integer)
            If (_minorTickLength <> value) Then
                _minorTickLength = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


	''' <summary>
	''' The setter accepts any integer. It does not check the value against zero or against the
	''' minor interval count.
	''' </summary>
	Public Property MajorIntervals() As Integer
        Get
            Return _majorIntervals
        End Get
        Set(ByVal value As Integer)
            If (_majorIntervals <> value) Then
                _majorIntervals = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


	Public Property MinorIntervals() As Integer
        Get
            Return _minorIntervals
        End Get
        Set(ByVal value As Integer)
            If (_minorIntervals <> value) Then
                _minorIntervals = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


	''' <summary>
	''' The setter does not check that the key exists in any line list. A key that is missing is
	''' replaced only when FixInvalidKeyReferences runs.
	''' </summary>
	Public Property AxisLineKey() As Integer
        Get
            Return _axisLineKey
        End Get
        Set(ByVal value As Integer)
            If (_axisLineKey <> value) Then
                _axisLineKey = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


	Public Property MajorTickLineKey() As Integer
        Get
            Return _majorTickLineKey
        End Get
        Set(ByVal value As Integer)
            If (_majorTickLineKey <> value) Then
                _majorTickLineKey = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


	Public Property MinorTickLineKey() As Integer
        Get
            Return _minorTickLineKey
        End Get
        Set(ByVal value As Integer)
            If (_minorTickLineKey <> value) Then
                _minorTickLineKey = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


	Public Property ShowTitle() As Boolean
        Get
            Return _showTitle
        End Get
        Set(ByVal value As Boolean)
            If (_showTitle <> value) Then
                _showTitle = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


	Public Property ShowUnits() As Boolean
        Get
            Return _showUnits
        End Get
        Set(ByVal value As Boolean)
            If (_showUnits <> value) Then
                _showUnits = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


	Public Property TitleFontKey() As Integer
        Get
            Return _titleFontKey
        End Get
        Set(ByVal value As Integer)
            If (_titleFontKey <> value) Then
                _titleFontKey = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


	Public Property LabelFontKey() As Integer
        Get
            Return _labelFontKey
        End Get
        Set(ByVal value As Integer)
            If (_labelFontKey <> value) Then
                _labelFontKey = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


	''' <summary>
	''' Unlike the keys around it, this value is never checked or repaired by
	''' FixInvalidKeyReferences.
	''' </summary>
	Public Property ArrowHeadLength() As Integer
        Get
            Return _arrowHeadLength
        End Get
        Set(ByVal value As Integer)
            If (_arrowHeadLength <> value) Then
                _arrowHeadLength = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


	Public Property ArrowHeadKey() As Integer
        Get
            Return _arrowHeadKey
        End Get
        Set(ByVal value As Integer)
            If (_arrowHeadKey <> value) Then
                _arrowHeadKey = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

	Public Property ShowArrowHead() As Boolean
		Get
			Return _showArrowHead
		End Get
		Set(ByVal value As Boolean)
			If (_showArrowHead <> value) Then
				_showArrowHead = value
				MarkAsNeedingSaving()
			End If
		End Set
	End Property

	Public Property VerticalTitle() As Boolean
		Get
			Return _verticalTitle
		End Get
		Set(ByVal value As Boolean)
			If (_verticalTitle <> value) Then
				_verticalTitle = value
				MarkAsNeedingSaving()
			End If
		End Set
	End Property

	Public Property VerticalLabels() As Boolean
		Get
			Return _verticalLabels
		End Get
		Set(ByVal value As Boolean)
			If (_verticalLabels <> value) Then
				_verticalLabels = value
				MarkAsNeedingSaving()
			End If
		End Set
	End Property

#End Region

#Region "Methods"

	''' <summary>
	''' The result is True only when all of this class's fields equal their defaults. Inherited
	''' members such as Key and Name are not part of the test, and AndAlso stops at the first field
	''' that differs.
	''' </summary>
	Public Function HasDefaultSettings() As Boolean

		' The base date is compared with the date this instance captured when it was created, not
		' with today's date. A base date copied from an instance created on a different day makes
		' the result False.
		Return _autoLabels = DEFAULT_AUTO_LABELS AndAlso
			_labelOffset = DEFAULT_LABEL_OFFSET AndAlso
            _labelPosition = DEFAULT_LABEL_POSITION AndAlso
            _labelFormat = DEFAULT_LABEL_FORMAT AndAlso
			_labelDecimalPlaces = DEFAULT_LABEL_DECIMAL_PLACES AndAlso
			Date.Compare(_labelBaseDate, DEFAULT_LABEL_BASE_DATE) = 0 AndAlso
			_majorTickPosition = DEFAULT_MAJOR_TICK_POSITION AndAlso
			 _minorTickPosition = DEFAULT_MINOR_TICK_POSITION AndAlso
			_majorTickLength = DEFAULT_MAJOR_TICK_LENGTH AndAlso
			_minorTickLength = DEFAULT_MINOR_TICK_LENGTH AndAlso
			_majorIntervals = DEFAULT_MAJOR_INTERVALS AndAlso
			_minorIntervals = DEFAULT_MINOR_INTERVALS AndAlso
			_axisLineKey = DEFAULT_AXIS_LINE_KEY AndAlso
			_majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY AndAlso
			_minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY AndAlso
			_showTitle = DEFAULT_SHOW_TITLE AndAlso
			_showUnits = DEFAULT_SHOW_UNITS AndAlso
			_titleFontKey = DEFAULT_TITLE_FONT_KEY AndAlso
			_labelFontKey = DEFAULT_LABEL_FONT_KEY AndAlso
			_arrowHeadLength = DEFAULT_ARROWHEAD_LENGTH AndAlso
			_arrowHeadKey = DEFAULT_ARROWHEAD_KEY AndAlso
			_showArrowHead = DEFAULT_SHOW_ARROWHEAD AndAlso
			_verticalTitle = DEFAULT_VERTICAL_TITLE AndAlso
			_verticalLabels = DEFAULT_VERTICAL_LABELS

	End Function

	''' <summary>
	''' The template is marked as needing saving, and
	''' members of the base class are left as they are. The base date goes back to the date captured
	''' when this instance was created.
	''' </summary>
	Public Sub ApplyDefaultSettings()
		' Unlike the property setters, this marks the template unconditionally, even when every
		' field already had its default value. The keys are reset to the constant defaults without
		' checking whether they exist in any template list.
		_autoLabels = DEFAULT_AUTO_LABELS
		_labelOffset = DEFAULT_LABEL_OFFSET
		_labelPosition = DEFAULT_LABEL_POSITION
		_labelFormat = DEFAULT_LABEL_FORMAT
		_labelDecimalPlaces = DEFAULT_LABEL_DECIMAL_PLACES
		_labelBaseDate = DEFAULT_LABEL_BASE_DATE
		_majorTickPosition = DEFAULT_MAJOR_TICK_POSITION
		_minorTickPosition = DEFAULT_MINOR_TICK_POSITION
		_majorTickLength = DEFAULT_MAJOR_TICK_LENGTH
		_minorTickLength = DEFAULT_MINOR_TICK_LENGTH
		_majorIntervals = DEFAULT_MAJOR_INTERVALS
		_minorIntervals = DEFAULT_MINOR_INTERVALS
		_axisLineKey = DEFAULT_AXIS_LINE_KEY
		_majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY
		_minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY
		_showTitle = DEFAULT_SHOW_TITLE
		_showUnits = DEFAULT_SHOW_UNITS
		_titleFontKey = DEFAULT_TITLE_FONT_KEY
		_labelFontKey = DEFAULT_LABEL_FONT_KEY
		_arrowHeadLength = DEFAULT_ARROWHEAD_LENGTH
		_arrowHeadKey = DEFAULT_ARROWHEAD_KEY
		_showArrowHead = DEFAULT_SHOW_ARROWHEAD
		_verticalTitle = DEFAULT_VERTICAL_TITLE
		_verticalLabels = DEFAULT_VERTICAL_LABELS
		MarkAsNeedingSaving()
	End Sub

	''' <summary>
	''' The base members are compared first, then each axis field in declaration order, and the
	''' first mismatch returns False.
	''' </summary>
	Public Shared Operator =(ByVal l As AxisViewTemplate, ByVal r As AxisViewTemplate) As Boolean

		' The casts make VB use TemplateBase's operator for the inherited members. Without them,
		' overload resolution would pick AxisViewTemplate's <>, which calls this operator again
		' and recurses without end.
		If CType(l, TemplateBase) <> CType(r, TemplateBase) Then Return False
		If l._autoLabels <> r._autoLabels Then Return False
		If l._labelOffset <> r._labelOffset Then Return False
		If l._labelPosition <> r._labelPosition Then Return False
		If l._labelFormat <> r._labelFormat Then Return False
		If l._labelDecimalPlaces <> r._labelDecimalPlaces Then Return False
		' The date is compared with Date.Compare so that only equal ticks count as a match, the
		' same rule the LabelBaseDate setter uses.
		If Date.Compare(l._labelBaseDate, r._labelBaseDate) <> 0 Then Return False
		If l._majorTickPosition <> r._majorTickPosition Then Return False
		If l._minorTickPosition <> r._minorTickPosition Then Return False
		If l._majorTickLength <> r._majorTickLength Then Return False
		If l._minorTickLength <> r._minorTickLength Then Return False
		If l._majorIntervals <> r._majorIntervals Then Return False
		If l._minorIntervals <> r._minorIntervals Then Return False
		If l._axisLineKey <> r._axisLineKey Then Return False
		If l._majorTickLineKey <> r._majorTickLineKey Then Return False
		If l._minorTickLineKey <> r._minorTickLineKey Then Return False
		If l._showTitle <> r._showTitle Then Return False
		If l._showUnits <> r._showUnits Then Return False
		If l._titleFontKey <> r._titleFontKey Then Return False
		If l._labelFontKey <> r._labelFontKey Then Return False
		If l._arrowHeadLength <> r._arrowHeadLength Then Return False
		If l._arrowHeadKey <> r._arrowHeadKey Then Return False
		If l._showArrowHead <> r._showArrowHead Then Return False
		If l._verticalTitle <> r._verticalTitle Then Return False
		If l._verticalLabels <> r._verticalLabels Then Return False

		' Reaching this line means the base comparison passed and all 24 axis fields matched. The
		' per-instance default base date is not compared.
		Return True

	End Operator


	''' <summary>
	''' VB requires = and &lt;&gt; to be declared as a pair. Defining &lt;&gt; as the negation of =
	''' keeps the two operators consistent whenever = changes.
	''' </summary>
	Public Shared Operator <>(ByVal val1 As AxisViewTemplate, ByVal val2 As AxisViewTemplate) As Boolean

		Return Not (val1 = val2)

	End Operator


	''' <summary>
	''' Copies the inherited members and then every axis field from obj. The copying constructors
	''' depend on it to replace their freshly loaded defaults.
	''' </summary>
	Public Overrides Sub MemberCopy(ByVal obj As Object)

		' When obj is this same instance, nothing is copied and every field stays as it is.
		If Not Object.ReferenceEquals(Me, obj) Then

            ' The base members are copied before the cast. If obj is not an AxisViewTemplate, the
            ' cast below throws an InvalidCastException after the base members have already been
            ' overwritten.
            MyBase.MemberCopy(obj)

            Dim s As AxisViewTemplate = CType(obj, AxisViewTemplate)

			_autoLabels = s._autoLabels
			_labelOffset = s._labelOffset
			_labelPosition = s._labelPosition
			_labelFormat = s._labelFormat
			_labelDecimalPlaces = s._labelDecimalPlaces
			' The stored base date is copied, but the per-instance default date is not, so the
			' copy still measures defaults against the date of its own creation.
			_labelBaseDate = s._labelBaseDate
			_majorTickPosition = s._majorTickPosition
			_minorTickPosition = s._minorTickPosition
			_majorTickLength = s._majorTickLength
			_minorTickLength = s._minorTickLength
			_majorIntervals = s._majorIntervals
			_minorIntervals = s._minorIntervals
			_axisLineKey = s._axisLineKey
			_majorTickLineKey = s._majorTickLineKey
			_minorTickLineKey = s._minorTickLineKey
			_showTitle = s._showTitle
			_showUnits = s._showUnits
			_titleFontKey = s._titleFontKey
			_labelFontKey = s._labelFontKey
			_arrowHeadLength = s._arrowHeadLength
			_arrowHeadKey = s._arrowHeadKey
			_showArrowHead = s._showArrowHead
			_verticalTitle = s._verticalTitle
			_verticalLabels = s._verticalLabels

		End If

	End Sub

	''' <summary>
	''' Each of the six keys goes through up to three steps. If it is missing from its list, it
	''' takes defaultTemplate's key, or the class default when defaultTemplate is Nothing, and if
	''' that is also missing it takes the key of the list's first item. The fields are assigned
	''' directly, so these repairs never call MarkAsNeedingSaving.
	''' </summary>
	Public Sub FixInvalidKeyReferences(ByVal allLineViewTemplates As LineViewTemplateList, ByVal allFontViewTemplates As FontViewTemplateList, ByVal allArrowHeadViewTemplates As ArrowHeadViewTemplateList, ByVal defaultTemplate As AxisViewTemplate)

		' For example, if _axisLineKey holds a key that is not in the line list and no default
		' template is given, it becomes DEFAULT_AXIS_LINE_KEY. If that key is also absent, the
		' next step takes the key of the first line template.
		If Not allLineViewTemplates.ExistsByKey(_axisLineKey) Then
			If defaultTemplate Is Nothing Then _axisLineKey = DEFAULT_AXIS_LINE_KEY Else _axisLineKey = defaultTemplate.AxisLineKey

            ' This last step takes the key of whichever template sits first in the list, so the
            ' result depends on the list's order.
            If Not allLineViewTemplates.ExistsByKey(_axisLineKey) Then _axisLineKey = allLineViewTemplates.Item(0).Key
        End If

		' The tick line keys follow the same steps against the same line list, each falling back
		' to its own default.
		If Not allLineViewTemplates.ExistsByKey(_majorTickLineKey) Then
			If defaultTemplate Is Nothing Then _majorTickLineKey = DEFAULT_MAJOR_TICK_LINE_KEY Else _majorTickLineKey = defaultTemplate.MajorTickLineKey

            If Not allLineViewTemplates.ExistsByKey(_majorTickLineKey) Then _majorTickLineKey = allLineViewTemplates.Item(0).Key
        End If

		If Not allLineViewTemplates.ExistsByKey(_minorTickLineKey) Then
			If defaultTemplate Is Nothing Then _minorTickLineKey = DEFAULT_MINOR_TICK_LINE_KEY Else _minorTickLineKey = defaultTemplate.MinorTickLineKey

            If Not allLineViewTemplates.ExistsByKey(_minorTickLineKey) Then _minorTickLineKey = allLineViewTemplates.Item(0).Key
        End If

		' The title and label font keys go through the same steps against the font list.
		If Not allFontViewTemplates.ExistsByKey(_titleFontKey) Then
			If defaultTemplate Is Nothing Then _titleFontKey = DEFAULT_TITLE_FONT_KEY Else _titleFontKey = defaultTemplate.TitleFontKey

            If Not allFontViewTemplates.ExistsByKey(_titleFontKey) Then _titleFontKey = allFontViewTemplates.Item(0).Key
        End If

		If Not allFontViewTemplates.ExistsByKey(_labelFontKey) Then
			If defaultTemplate Is Nothing Then _labelFontKey = DEFAULT_LABEL_FONT_KEY Else _labelFontKey = defaultTemplate.LabelFontKey

            If Not allFontViewTemplates.ExistsByKey(_labelFontKey) Then _labelFontKey = allFontViewTemplates.Item(0).Key
        End If

		' The arrowhead key goes through the same steps against the arrowhead list. The arrowhead
		' length and every non-key setting are left as they are.
		If Not allArrowHeadViewTemplates.ExistsByKey(_arrowHeadKey) Then
			If defaultTemplate Is Nothing Then _arrowHeadKey = DEFAULT_ARROWHEAD_KEY Else _arrowHeadKey = defaultTemplate.ArrowHeadKey

			If Not allArrowHeadViewTemplates.ExistsByKey(_arrowHeadKey) Then _arrowHeadKey = allArrowHeadViewTemplates.Item(0).Key
		End If

	End Sub

	''' <summary>
	''' Here the method does nothing. It is Overridable so that a derived template can supply its
	''' own checks.
	''' </summary>
	Public Overridable Sub Validate()

	End Sub

#End Region

End Class
End Namespace
