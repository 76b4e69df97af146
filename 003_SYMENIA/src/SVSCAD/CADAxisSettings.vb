' Holds the drawing settings of one axis: its box coordinates, where it crosses the other axis,
' title and label text styles, and pen and tick options. A constructor fills the coordinates and
' then calls OtherSettings for the defaults. The X0..Y1 properties and CrossAtValue each read and
' write one of two stored copies, and the Changed flags choose which copy. SetRotatedCoord saves
' the X range and crossing before replacing them, and RecoverOriginalCoord puts them back, so the
' two are meant to be called in that order. Fonts and colors reach XML through Xml surrogate
' properties, and the XMLdbl/XMLnew properties expose both coordinate copies whatever the flags
' say.
Imports System.Drawing
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAUtilities.SVSXMLHelper
Namespace SVSCAD
    ''' <summary>
    ''' Axis information
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Class CADAxisSettings
        Implements ICloneable
        ''' <summary>
        ''' Coordinates of the axis box as set by a constructor or SetBoundingBox. X0..Y1 read and
        ''' write these only while the matching Changed flag is False.
        ''' </summary>
        Private dblX0 As Single
        Private dblY0 As Single
        Private dblX1 As Single
        Private dblY1 As Single
        '
        Private newX0 As Single
        ''' <summary>
        ''' Together with newX0, these alternate coordinates start equal to the dbl values. X0..Y1
        ''' switch to them once the matching Changed flag is True, so an edit made under one flag
        ''' state is invisible under the other.
        ''' </summary>
        Private newY0 As Single
        Private newX1 As Single
        Private newY1 As Single
        '
        Private clonedX0 As Single
        ''' <summary>
        ''' Along with clonedX0, these hold the state saved by SetRotatedCoord. Only clonedX0,
        ''' clonedX1 and clonedCrossAt are written there, and RecoverOriginalCoord restores those
        ''' three.
        ''' </summary>
        Private clonedY0 As Single
        Private clonedX1 As Single
        Private clonedY1 As Single
        Private clonedCrossAt As Single
        ''' <summary>
        ''' Set True by SetRotatedCoord and never cleared in this class, so RecoverOriginalCoord
        ''' stays enabled once any save has happened.
        ''' </summary>
        Private blnCloned As Boolean = False
        '
        Private blnShow As Boolean                                      'Show axis
        Private intMajorGrid As Integer                                 'Major grid number
        Private intMinorGrid As Integer                                 'Minor grid number
        ''' <summary>
        ''' The storage rule is the reverse of the coordinates: CrossAtValue uses this field while
        ''' CrossAtChanged is True and uses newCrossAt while it is False.
        ''' </summary>
        Private dblCrossAt As Single                                    'Cross the axis at
        Private newCrossAt As Single                                    'New crossing position
        Private blnCrossAtMax As Boolean                                'Checkbox for at max
        Private strAxisTitle As String = ""                             'Axis title
        ''' <summary>
        ''' Cached title anchor. The TitleX0/TitleY0 getters recompute or replace it for axis types
        ''' 0 and 1, so a value written here does not always come back out.
        ''' </summary>
        Private dblTitleX0 As Single                                    'Start point of axisTitle
        Private dblTitleY0 As Single
        Private theTitleFont As Font                                    'Font for title
        Private theTitleFontFg As Color                                 'Fg color for title
        Private blnTitleBox As Boolean = False                          'Background box around Title
        Private theTitleFontBg As Color                                 'Bg color for Fill Color
        '
        Private blnTitleTransparent As Boolean = False                  'Check whether the box is transparent
        '
        Private theLabelFont As Font                                    'Font for label
        Private theLabelFontFg As Color                                 'Fg color for label
        Private blnLabelBox As Boolean = False                          'Background box around Label
        Private theLabelFontBg As Color                                 'Bg color for Fill Color
        '
        Private blnLabelTransparent As Boolean = False                  'Check whether the box is transparent
        '
        Private labelFormatCategory As String                           'Category for number format
        Private labelDecimalDigits As Integer                           'Number of decimal digits
        ''' <summary>
        ''' Only its initializer sets this; OtherSettings leaves it alone, so a new axis starts with
        ''' it False.
        ''' </summary>
        Private labelDecimalSet As Boolean = False                      'Decimal is set
        '
        Private blnLabelNone As Boolean                                 'Display label none
        Private blnLabelAuto As Boolean                                 'Display label auto
        Private blnLabelLow As Boolean                                  'Manually define label low
        Private blnLabelHigh As Boolean                                 'Manually define label high
        Private dblLabelPositionAuto As Single
        Private dblLabelPositionLow As Single
        Private dblLabelPositionHigh As Single
        Private blnAxisNone As Boolean                                  'Display axis none
        Private blnAxisAuto As Boolean                                  'Display axis auto
        Private blnAxisCustom As Boolean                                'Manually define axis
        Private intAxisPenStyle As CADDEF.SYMENIA_LINE_STYLE                'Axis pen style
        Private theAxisPenFg As Color                                   'Axis pen color
        Private intAxisPenWidth As Integer                              'Axis pen weight
        Private intMajorTickLen As Integer                              'Major tick length
        Private intMajorTickWeight As Integer                           'Major tick weight
        Private blnMajorTickNone As Boolean                             'Display major tick none
        Private blnMajorTickOutside As Boolean                          'Display major tick outside
        Private blnMajorTickInside As Boolean                           'Display major tick inside
        Private blnMajorTickCross As Boolean                            'Display major tick cross
        Private intMinorTickLen As Integer                              'Minor tick length
        Private intMinorTickWeight As Integer                           'Minor tick weight
        Private blnMinorTickNone As Boolean                             'Display minor tick none
        Private blnMinorTickOutside As Boolean                          'Display minor tick outside
        Private blnMinorTickInside As Boolean                           'Display minor tick inside
        Private blnMinorTickCross As Boolean                            'Display minor tick cross
        '
        Private blnX0Changed As Boolean
        Private blnX1Changed As Boolean
        Private blnY0Changed As Boolean
        Private blnY1Changed As Boolean
        Private blnMajorDivChanged As Boolean
        Private blnMinorDivChanged As Boolean
        Private blnCrossAtChanged As Boolean                            'Has crossAt been changed?
        ''' <summary>
        ''' Set to 50 by the array constructor and 0 by the coordinate constructor; SetBoundingBox
        ''' keeps the current value.
        ''' </summary>
        Private intExtraLen As Integer                                  'Make the axis extra longer
        '
        Public axisType As Integer

        ''' <summary>
        ''' Leaves every field at its initializer value. OtherSettings is not called, so the fonts,
        ''' colors and the 10-division grid counts stay unset until something assigns them, for
        ''' example XML deserialization.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Parameter axisType: 0 is x, 1 is y
        ''' </summary>
        ''' <param name="theType">Type of axis</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal boundingBox As Single(), ByVal theType As Integer, systemType As SYMENIA.SVSFEModels.GeneralDEF.SYSTEM_TYPE)
            ' The array order is x0, x1, y0, y1. It differs from the coordinate constructor, which
            ' takes x0, y0, x1, y1.
            dblX0 = boundingBox(0)
            dblX1 = boundingBox(1)
            dblY0 = boundingBox(2)
            dblY1 = boundingBox(3)
            ' Both copies get the same box, so X0..Y1 return it whichever way the Changed flags
            ' are later set.
            newX0 = dblX0
            newY0 = dblY0
            newX1 = dblX1
            newY1 = dblY1
            axisType = theType
            Select Case axisType
                Case 0
                    ' In an axisymmetric system the horizontal axis is titled R instead of X, and
                    ' the vertical axis gets Z instead of Y.
                    If systemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                        strAxisTitle = "R"
                    Else
                        strAxisTitle = "X"
                    End If
                    intExtraLen = 50
                    ' A horizontal axis sits on the bottom edge and its title at mid-width. For
                    ' box {0, 100, 0, 50} the crossing is 0 and the title anchor is (50, 0).
                    dblCrossAt = dblY0
                    newCrossAt = dblCrossAt 'Moving the axis
                    dblTitleX0 = dblX0 + (dblX1 - dblX0) / 2
                    dblTitleY0 = dblCrossAt
                Case 1
                    If systemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                        strAxisTitle = "Z"
                    Else
                        strAxisTitle = "Y"
                    End If
                    intExtraLen = 50
                    ' A vertical axis sits on the left edge with its title at mid-height. For box
                    ' {0, 100, 0, 50} the crossing is 0 and the title anchor is (0, 25).
                    dblCrossAt = dblX0
                    newCrossAt = dblCrossAt 'Moving the axis
                    dblTitleX0 = dblCrossAt
                    dblTitleY0 = dblY0 + (dblY1 - dblY0) / 2
                Case Else
                    ' Any other type shows an error box, but the coordinates stay stored. The
                    ' crossing and title position stay 0, the title text stays empty, and
                    ' ExtraLength stays 0.
                    MessageBox.Show("WrongAxisType", GlobalSettings.Language.Translate("CADAxisSettings", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Select
            ' Runs after the Select, so fonts, ticks and pen defaults are set even when the type
            ' was rejected.
            OtherSettings()
        End Sub

        ''' <summary>
        ''' Replaces both coordinate copies and resets the crossing and title anchor to the box
        ''' edge, which discards any custom CrossAtValue. The title text, ExtraLength, style
        ''' settings and Changed flags are kept.
        ''' </summary>
        Public Sub SetBoundingBox(ByVal boundingBox As Single())
            dblX0 = boundingBox(0)
            dblX1 = boundingBox(1)
            dblY0 = boundingBox(2)
            dblY1 = boundingBox(3)
            newX0 = dblX0
            newY0 = dblY0
            newX1 = dblX1
            newY1 = dblY1
            ' Uses axisType as already set. After the parameterless constructor it is 0 unless
            ' assigned, so the box is treated as a horizontal axis.
            Select Case axisType
                Case 0
                    dblCrossAt = dblY0
                    newCrossAt = dblCrossAt 'Moving the axis
                    dblTitleX0 = dblX0 + (dblX1 - dblX0) / 2
                    dblTitleY0 = dblCrossAt
                Case 1
                    dblCrossAt = dblX0
                    newCrossAt = dblCrossAt 'Moving the axis
                    dblTitleX0 = dblCrossAt
                    dblTitleY0 = dblY0 + (dblY1 - dblY0) / 2
                Case Else
                    MessageBox.Show("WrongAxisType", GlobalSettings.Language.Translate("CADAxisSettings", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Select
        End Sub

        ''' <summary>
        ''' Coordinates come in as x0, y0, x1, y1, unlike the array constructor. ExtraLength is 0
        ''' here and 50 in the array constructor.
        ''' </summary>
        Public Sub New(ByVal x00 As Single, ByVal y00 As Single, ByVal x01 As Single, ByVal y01 As Single, ByVal theType As Integer)
            'Parameter theType: 0 is x, 1 is y
            dblX0 = x00
            dblX1 = x01
            dblY0 = y00
            dblY1 = y01
            newX0 = dblX0
            newY0 = dblY0
            newX1 = dblX1
            newY1 = dblY1
            axisType = theType
            'Set axis title and other settings
            Select Case theType
                Case 0
                    ' This constructor ignores the system type, so the titles are always X and Y.
                    strAxisTitle = "X"
                    intExtraLen = 0
                    dblCrossAt = dblY0
                    newCrossAt = dblCrossAt
                    dblTitleX0 = dblX0 + (dblX1 - dblX0) / 2
                    dblTitleY0 = dblCrossAt
                Case 1
                    strAxisTitle = "Y"
                    intExtraLen = 0
                    dblCrossAt = dblX0
                    newCrossAt = dblCrossAt
                    dblTitleX0 = dblCrossAt
                    dblTitleY0 = dblY0 + (dblY1 - dblY0) / 2
                Case Else
                    MessageBox.Show("WrongAxisType", GlobalSettings.Language.Translate("CADAxisSettings", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Select

            'Set other default values
            OtherSettings()
        End Sub

        ''' <summary>
        ''' Sets the display defaults shared by both parameterised constructors. It creates new Font
        ''' objects for each instance, and it clears the Changed flags, so X0..Y1 start on the dbl
        ''' copy and CrossAtValue on newCrossAt. Transparency flags, labelDecimalSet and ExtraLength
        ''' are left as they were.
        ''' </summary>
        Private Sub OtherSettings()
            blnShow = True : intMajorGrid = 10 : intMinorGrid = 10
            'Title font and its other settings
            theTitleFont = New Font("Arial", 12, FontStyle.Regular) 'Default to text 3 font
            theTitleFontFg = Color.Black : blnTitleBox = False : theTitleFontBg = Color.White
            'Label font and its other settings
            theLabelFont = New Font("Arial", 9, FontStyle.Italic) 'Default to text 7 font
            theLabelFontFg = Color.Black : blnLabelBox = False : theLabelFontBg = Color.White

            ' The decimal-digit count starts at 1 but SetNumberOfDecimalDigits starts False; the
            ' two are stored independently.
            labelFormatCategory = "Number" : labelDecimalDigits = 1
            blnLabelNone = False : blnLabelAuto = True : blnLabelLow = False : blnLabelHigh = False
            blnAxisNone = False : blnAxisAuto = True : blnAxisCustom = False
            intAxisPenStyle = CADDEF.SYMENIA_LINE_STYLE.SOLID : theAxisPenFg = Color.Black : intAxisPenWidth = 2
            intMajorTickLen = 6 : intMajorTickWeight = 1
            ' Major ticks default to crossing the axis line, and minor ticks (next line) default
            ' to the inside. Each tick-style setter changes only its own flag.
            blnMajorTickNone = False : blnMajorTickOutside = False : blnMajorTickInside = False : blnMajorTickCross = True
            intMinorTickLen = 3 : intMinorTickWeight = 1
            blnMinorTickNone = False : blnMinorTickOutside = False : blnMinorTickInside = True : blnMinorTickCross = False
            blnX0Changed = False : blnX1Changed = False : blnY0Changed = False : blnY1Changed = False
            blnMajorDivChanged = False : blnMinorDivChanged = False : blnCrossAtChanged = False
            blnCrossAtMax = False
        End Sub
        ''' <summary>
        ''' DirectCast throws InvalidCastException if the helper returns an object of another type.
        ''' How deep the copy goes depends on Miscelllaneous.CloneObject.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return DirectCast(Miscelllaneous.CloneObject(Me), CADAxisSettings)
        End Function

        ''' <summary>
        ''' Flipping this does not copy a value between dblCrossAt and newCrossAt; it only changes
        ''' which one CrossAtValue reads and writes.
        ''' </summary>
        Public Property CrossAtChanged() As Boolean
            Get
                Return blnCrossAtChanged
            End Get
            Set(ByVal value As Boolean)
                blnCrossAtChanged = value
            End Set
        End Property
        ''' <summary>
        ''' Flipping this or the other coordinate flags moves no data. Example: X0 reads 0, then
        ''' X0Changed = True and X0 = 5 writes newX0 = 5. After X0Changed = False, X0 reads 0 again.
        ''' </summary>
        Public Property X0Changed() As Boolean
            Get
                Return blnX0Changed
            End Get
            Set(ByVal value As Boolean)
                blnX0Changed = value
            End Set
        End Property
        Public Property Y0Changed() As Boolean
            Get
                Return blnY0Changed
            End Get
            Set(ByVal value As Boolean)
                blnY0Changed = value
            End Set
        End Property
        Public Property X1Changed() As Boolean
            Get
                Return blnX1Changed
            End Get
            Set(ByVal value As Boolean)
                blnX1Changed = value
            End Set
        End Property
        Public Property Y1Changed() As Boolean
            Get
                Return blnY1Changed
            End Get
            Set(ByVal value As Boolean)
                blnY1Changed = value
            End Set
        End Property
        ''' <summary>
        ''' Besides choosing storage, this flag gates the MajorGrid setter, and MinorDivChanged does
        ''' the same for MinorGrid.
        ''' </summary>
        Public Property MajorDivChanged() As Boolean
            Get
                Return blnMajorDivChanged
            End Get
            Set(ByVal value As Boolean)
                blnMajorDivChanged = value
            End Set
        End Property
        Public Property MinorDivChanged() As Boolean
            Get
                Return blnMinorDivChanged
            End Get
            Set(ByVal value As Boolean)
                blnMinorDivChanged = value
            End Set
        End Property
        ''' <summary>
        ''' X0 and newX0 are not going to have any differnce in one session
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property X0() As Single
            Get
                ' The same flag picks the copy for both get and set, so a read after a write under
                ' the same flag state always returns the written value.
                If blnX0Changed Then Return newX0 Else Return dblX0
            End Get
            Set(ByVal value As Single)
                If blnX0Changed Then newX0 = value Else dblX0 = value
            End Set
        End Property
        Public Property Y0() As Single
            Get
                If blnY0Changed Then Return newY0 Else Return dblY0
            End Get
            Set(ByVal value As Single)
                If blnY0Changed Then newY0 = value Else dblY0 = value
            End Set
        End Property
        Public Property X1() As Single
            Get
                If blnX1Changed Then Return newX1 Else Return dblX1
            End Get
            Set(ByVal value As Single)
                If blnX1Changed Then newX1 = value Else dblX1 = value
            End Set
        End Property
        Public Property Y1() As Single
            Get
                If blnY1Changed Then Return newY1 Else Return dblY1
            End Get
            Set(ByVal value As Single)
                If blnY1Changed Then newY1 = value Else dblY1 = value
            End Set
        End Property
        Public Property ShowAxis() As Boolean
            Get
                Return blnShow
            End Get
            Set(ByVal value As Boolean)
                blnShow = value
            End Set
        End Property
        Public Property MajorGrid() As Integer
            Get
                ' Falls back to 10 unless the flag is True and the stored count is positive.
                ' Example: flag True with a stored 0 or -3 gives 10, and flag True with a stored 4
                ' gives 4.
                If blnMajorDivChanged = True AndAlso intMajorGrid > 0 Then
                    Return intMajorGrid
                Else
                    Return 10
                End If
            End Get
            Set(ByVal value As Integer)
                ' Ignored while the flag is False, so a count has to be written after
                ' MajorDivChanged is set, or the stored value stays as before.
                If blnMajorDivChanged Then intMajorGrid = value
            End Set
        End Property
        Public Property MinorGrid() As Integer
            Get
                If blnMinorDivChanged = True AndAlso intMinorGrid > 0 Then
                    Return intMinorGrid
                Else
                    Return 10
                End If
            End Get
            Set(ByVal value As Integer)
                If blnMinorDivChanged Then intMinorGrid = value
            End Set
        End Property
        Public Property CrossAtValue() As Single
            Get
                ' Example: both fields start at Y0 = 0. CrossAtValue = 20 with the flag False
                ' writes newCrossAt. Setting CrossAtChanged True then makes CrossAtValue read
                ' dblCrossAt, which is 0.
                If blnCrossAtChanged Then Return dblCrossAt Else Return newCrossAt
            End Get
            Set(ByVal value As Single)
                If blnCrossAtChanged Then dblCrossAt = value Else newCrossAt = value
            End Set
        End Property

        Public Property AxisTitle() As String
            Get
                Return strAxisTitle
            End Get
            Set(ByVal value As String)
                strAxisTitle = value
            End Set
        End Property

        Public Property TitleX0() As Single
            Get
                ' A vertical axis puts its title on the axis line itself, so the title's X is the
                ' crossing position.
                If axisType = 1 Then
                    Return CrossAtValue
                ElseIf axisType = 0 Then
                    ' Recomputed on every read from the current X0/X1. Example: X0 = 10 and X1 =
                    ' 90 give 50, so a value stored through the setter for a horizontal axis is
                    ' overwritten here.
                    dblTitleX0 = X0 + (X1 - X0) / 2
                    Return dblTitleX0
                End If
                ' Types other than 0 and 1 always report 0, even after the setter stored a value
                ' in dblTitleX0.
                Return 0
            End Get
            Set(ByVal value As Single)
                If axisType = 1 Then
                    ' For a vertical axis, moving the title horizontally moves the whole axis,
                    ' because the value is written to CrossAtValue.
                    CrossAtValue = value 'crosses at a different location
                Else
                    dblTitleX0 = value
                End If
            End Set
        End Property

        Public Property TitleY0() As Single
            Get
                ' Mirrors TitleX0: a horizontal axis reports its crossing as the title's Y, and
                ' setting it moves the axis. A vertical axis recomputes the mid-height from Y0/Y1
                ' on each read.
                If axisType = 0 Then
                    Return CrossAtValue
                ElseIf axisType = 1 Then
                    dblTitleY0 = Y0 + (Y1 - Y0) / 2
                    Return dblTitleY0
                End If
                Return 0
            End Get
            Set(ByVal value As Single)
                If axisType = 0 Then
                    CrossAtValue = value
                Else
                    dblTitleY0 = value
                End If
            End Set
        End Property

        Public Property ShowTitleBox() As Boolean
            Get
                Return blnTitleBox
            End Get
            Set(ByVal value As Boolean)
                blnTitleBox = value
            End Set
        End Property
        Public Property ShowLabelBox() As Boolean
            Get
                Return blnLabelBox
            End Get
            Set(ByVal value As Boolean)
                blnLabelBox = value
            End Set
        End Property


        Public Property TitleTransparent() As Boolean
            Get
                Return blnTitleTransparent
            End Get
            Set(ByVal value As Boolean)
                blnTitleTransparent = value
            End Set
        End Property

        Public Property LabelTransparent() As Boolean
            Get
                Return blnLabelTransparent
            End Get
            Set(ByVal value As Boolean)
                blnLabelTransparent = value
            End Set
        End Property

        Public Property LabelCategory() As String
            Get
                Return labelFormatCategory
            End Get
            Set(ByVal value As String)
                labelFormatCategory = value
            End Set
        End Property
        Public Property NumberDecimalDigits() As Integer
            Get
                Return labelDecimalDigits
            End Get
            Set(ByVal value As Integer)
                labelDecimalDigits = value
            End Set
        End Property

        ''' <summary>
        ''' Only a stored flag kept next to NumberDecimalDigits; nothing in this class reads it to
        ''' change the digit count.
        ''' </summary>
        Public Property SetNumberOfDecimalDigits() As Boolean
            Get
                Return labelDecimalSet
            End Get
            Set(ByVal value As Boolean)
                labelDecimalSet = value
            End Set
        End Property
        ''' <summary>
        ''' The four label placement flags are stored independently; no setter clears the others.
        ''' OtherSettings starts with Auto True and the rest False.
        ''' </summary>
        Public Property LabelNone() As Boolean
            Get
                Return blnLabelNone
            End Get
            Set(ByVal value As Boolean)
                blnLabelNone = value
            End Set
        End Property
        Public Property LabelAuto() As Boolean
            Get
                Return blnLabelAuto
            End Get
            Set(ByVal value As Boolean)
                blnLabelAuto = value
            End Set
        End Property
        Public Property LabelLow() As Boolean
            Get
                Return blnLabelLow
            End Get
            Set(ByVal value As Boolean)
                blnLabelLow = value
            End Set
        End Property
        Public Property LabelHigh() As Boolean
            Get
                Return blnLabelHigh
            End Get
            Set(ByVal value As Boolean)
                blnLabelHigh = value
            End Set
        End Property

        ''' <summary>
        ''' Like the label flags, None/Auto/Custom are independent. AxisAuto also overrides the pen
        ''' getters below.
        ''' </summary>
        Public Property AxisNone() As Boolean
            Get
                Return blnAxisNone
            End Get
            Set(ByVal value As Boolean)
                blnAxisNone = value
            End Set
        End Property
        Public Property AxisAuto() As Boolean
            Get
                Return blnAxisAuto
            End Get
            Set(ByVal value As Boolean)
                blnAxisAuto = value
            End Set
        End Property
        Public Property AxisCustom() As Boolean
            Get
                Return blnAxisCustom
            End Get
            Set(ByVal value As Boolean)
                blnAxisCustom = value
            End Set
        End Property

        Public Property AxisPenStyle() As CADDEF.SYMENIA_LINE_STYLE
            Get
                ' While AxisAuto is True the getter returns SOLID whatever was stored. The setter
                ' still stores the value, so turning Auto off reveals the last style written.
                If blnAxisAuto Then Return CADDEF.SYMENIA_LINE_STYLE.SOLID Else Return intAxisPenStyle
            End Get
            Set(ByVal value As CADDEF.SYMENIA_LINE_STYLE)
                intAxisPenStyle = value
            End Set
        End Property

        Public Property AxisPenWeight() As Integer
            Get
                ' The weight follows the same rule: a fixed 2 while AxisAuto is True, otherwise
                ' the stored width.
                If blnAxisAuto Then Return 2 Else Return intAxisPenWidth
            End Get
            Set(ByVal value As Integer)
                intAxisPenWidth = value
            End Set
        End Property

        Public Property MajorTickLen() As Integer
            Get
                Return intMajorTickLen
            End Get
            Set(ByVal value As Integer)
                intMajorTickLen = value
            End Set
        End Property
        Public Property MajorTickWeight() As Integer
            Get
                Return intMajorTickWeight
            End Get
            Set(ByVal value As Integer)
                intMajorTickWeight = value
            End Set
        End Property
        Public Property MajorTickNone() As Boolean
            Get
                Return blnMajorTickNone
            End Get
            Set(ByVal value As Boolean)
                blnMajorTickNone = value
            End Set
        End Property
        Public Property MajorTickOutside() As Boolean
            Get
                Return blnMajorTickOutside
            End Get
            Set(ByVal value As Boolean)
                blnMajorTickOutside = value
            End Set
        End Property
        Public Property MajorTickInside() As Boolean
            Get
                Return blnMajorTickInside
            End Get
            Set(ByVal value As Boolean)
                blnMajorTickInside = value
            End Set
        End Property
        Public Property MajorTickCross() As Boolean
            Get
                Return blnMajorTickCross
            End Get
            Set(ByVal value As Boolean)
                blnMajorTickCross = value
            End Set
        End Property

        Public Property MinorTickLen() As Integer
            Get
                Return intMinorTickLen
            End Get
            Set(ByVal value As Integer)
                intMinorTickLen = value
            End Set
        End Property
        Public Property MinorTickWeight() As Integer
            Get
                Return intMinorTickWeight
            End Get
            Set(ByVal value As Integer)
                intMinorTickWeight = value
            End Set
        End Property
        Public Property MinorTickNone() As Boolean
            Get
                Return blnMinorTickNone
            End Get
            Set(ByVal value As Boolean)
                blnMinorTickNone = value
            End Set
        End Property
        Public Property MinorTickOutside() As Boolean
            Get
                Return blnMinorTickOutside
            End Get
            Set(ByVal value As Boolean)
                blnMinorTickOutside = value
            End Set
        End Property
        Public Property MinorTickInside() As Boolean
            Get
                Return blnMinorTickInside
            End Get
            Set(ByVal value As Boolean)
                blnMinorTickInside = value
            End Set
        End Property
        Public Property MinorTickCross() As Boolean
            Get
                Return blnMinorTickCross
            End Get
            Set(ByVal value As Boolean)
                blnMinorTickCross = value
            End Set
        End Property

        ''' <summary>
        ''' How much longer than its box the axis is drawn. The two constructors give different
        ''' defaults (50 or 0).
        ''' </summary>
        Public Property ExtraLength() As Integer
            Get
                Return intExtraLen
            End Get
            Set(ByVal value As Integer)
                intExtraLen = value
            End Set
        End Property

        Public Property CrossAtMax() As Boolean
            Get
                Return blnCrossAtMax
            End Get
            Set(ByVal value As Boolean)
                blnCrossAtMax = value
            End Set
        End Property

        ''' <summary>
        ''' Font is marked XmlIgnore so XmlSerializer skips it and writes XmlTitleFont under the
        ''' element name TitleFont instead. The same pairing is used for the label font and all
        ''' colors below.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property TitleFont() As Font
            Get
                Return theTitleFont
            End Get
            Set(ByVal value As Font)
                theTitleFont = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElement("TitleFont")>
        Public Property XmlTitleFont() As XmlFont
            Get
                ' Converts through the SVSXMLHelper routines, so what is written is whatever
                ' TitleFont holds at that moment. After the parameterless constructor that may be
                ' Nothing.
                Return SerializeFont(TitleFont)
            End Get
            Set(ByVal value As XmlFont)
                TitleFont = DeserializeFont(value)
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()>
        Public Property LabelFont() As Font
            Get
                Return theLabelFont
            End Get
            Set(ByVal value As Font)
                theLabelFont = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElement("LabelFont")>
        Public Property XmlLabelFont() As XmlFont
            Get
                Return SerializeFont(LabelFont)
            End Get
            Set(ByVal value As XmlFont)
                LabelFont = DeserializeFont(value)
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()>
        Public Property TitleFontColor() As Color
            Get
                Return theTitleFontFg
            End Get
            Set(ByVal value As Color)
                theTitleFontFg = value
            End Set
        End Property

        ''' <summary>
        ''' Colors cross XML as strings produced by SerializeColor and turned back by
        ''' DeserializeColor.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("TitleFontColor")>
        Public Property XmlTitleFontColor() As String
            Get
                Return SerializeColor(TitleFontColor)
            End Get
            Set(ByVal value As String)
                TitleFontColor = DeserializeColor(value)
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()>
        Public Property TitleFillColor() As Color
            Get
                Return theTitleFontBg
            End Get
            Set(ByVal value As Color)
                theTitleFontBg = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElement("TitleFillColor")>
        Public Property XmlTitleFillColor() As String
            Get
                Return SerializeColor(TitleFillColor)
            End Get
            Set(ByVal value As String)
                TitleFillColor = DeserializeColor(value)
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()>
        Public Property LabelFontColor() As Color
            Get
                Return theLabelFontFg
            End Get
            Set(ByVal value As Color)
                theLabelFontFg = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElement("LabelFontColor")>
        Public Property XmlLabelFontColor() As String
            Get
                Return SerializeColor(LabelFontColor)
            End Get
            Set(ByVal value As String)
                LabelFontColor = DeserializeColor(value)
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()>
        Public Property LabelFillColor() As Color
            Get
                Return theLabelFontBg
            End Get
            Set(ByVal value As Color)
                theLabelFontBg = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElement("LabelFillColor")>
        Public Property XmlLabelFillColor() As String
            Get
                Return SerializeColor(LabelFillColor)
            End Get
            Set(ByVal value As String)
                LabelFillColor = DeserializeColor(value)
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()>
        Public Property AxisPenColor() As Color
            Get
                ' Returns Black while AxisAuto is True, ignoring the stored color, as the style
                ' and weight getters do.
                If blnAxisAuto Then Return Color.Black Else Return theAxisPenFg
            End Get
            Set(ByVal value As Color)
                theAxisPenFg = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElement("AxisPenColor")>
        Public Property XmlAxisPenColor() As String
            Get
                ' Serializes through the AxisPenColor getter, so with AxisAuto True the XML holds
                ' Black. On load that Black is written into the stored pen color, replacing
                ' whatever had been set.
                Return SerializeColor(AxisPenColor)
            End Get
            Set(ByVal value As String)
                AxisPenColor = DeserializeColor(value)
            End Set
        End Property

        ''' <summary>
        ''' These properties bypass the Changed flags and expose the raw dbl and new copies, so XML
        ''' keeps both coordinate sets whatever the flags are.
        ''' </summary>
        Public Property XMLdblX0() As Single
            Get
                Return dblX0
            End Get
            Set(ByVal value As Single)
                dblX0 = value
            End Set
        End Property
        Public Property XMLdblX1() As Single
            Get
                Return dblX1
            End Get
            Set(ByVal value As Single)
                dblX1 = value
            End Set
        End Property
        Public Property XMLdblY0() As Single
            Get
                Return dblY0
            End Get
            Set(ByVal value As Single)
                dblY0 = value
            End Set
        End Property
        Public Property XMLdblY1() As Single
            Get
                Return dblY1
            End Get
            Set(ByVal value As Single)
                dblY1 = value
            End Set
        End Property
        Public Property XMLnewX0() As Single
            Get
                Return newX0
            End Get
            Set(ByVal value As Single)
                newX0 = value
            End Set
        End Property
        Public Property XMLnewX1() As Single
            Get
                Return newX1
            End Get
            Set(ByVal value As Single)
                newX1 = value
            End Set
        End Property
        Public Property XMLnewY0() As Single
            Get
                Return newY0
            End Get
            Set(ByVal value As Single)
                newY0 = value
            End Set
        End Property
        Public Property XMLnewY1() As Single
            Get
                Return newY1
            End Get
            Set(ByVal value As Single)
                newY1 = value
            End Set
        End Property

        ''' <summary>
        ''' Replaces the X range with minX..maxX and moves the crossing to the new edge. The earlier
        ''' X range and crossing are kept for RecoverOriginalCoord.
        ''' </summary>
        Public Sub SetRotatedCoord(ByVal minX As Single, ByVal maxX As Single)
            ' Values are saved through the flag-aware properties. A second call before recovery
            ' saves the already rotated values, so recovery then returns only to the first
            ' rotation.
            clonedX0 = X0 : clonedX1 = X1 : clonedCrossAt = CrossAtValue : blnCloned = True
            X0 = minX : X1 = maxX
            Select Case axisType
                Case 0
                    ' A horizontal axis crosses at the current Y0. Example: minX = -20 and maxX =
                    ' 80 put X0 at -20, X1 at 80 and the title anchor X at 30, and dblTitleY0
                    ' takes the raw dblY1.
                    CrossAtValue = Y0
                    dblTitleX0 = X0 + (X1 - X0) / 2 : dblTitleY0 = dblY1
                Case 1
                    ' A vertical axis moves its crossing to the new X0 (minX), and its title
                    ' anchor X is set to the new X1.
                    CrossAtValue = X0 : dblTitleX0 = X1 : dblTitleY0 = Y0 + (Y1 - Y0) / 2
            End Select
        End Sub

        ''' <summary>
        ''' Does nothing unless SetRotatedCoord has run at least once. Because blnCloned is never
        ''' cleared, repeated calls restore the same saved values again.
        ''' </summary>
        Public Sub RecoverOriginalCoord()
            If blnCloned Then
                ' Writes go through the flag-aware properties. If a Changed flag was flipped since
                ' the save, the values land in the other storage copy.
                X0 = clonedX0 : X1 = clonedX1 : CrossAtValue = clonedCrossAt
                Select Case axisType
                    Case 0 : dblTitleX0 = X0 + (X1 - X0) / 2 : dblTitleY0 = dblY1
                    Case 1 : dblTitleX0 = X1 : dblTitleY0 = Y0 + (Y1 - Y0) / 2
                    ' Type 2 anchors the title at the lower-left corner (X0, Y0).
                    Case 2 : dblTitleX0 = X0 : dblTitleY0 = Y0
                End Select
            End If
        End Sub
    End Class
End Namespace
