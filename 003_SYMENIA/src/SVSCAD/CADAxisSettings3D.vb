' Holds the drawing settings for one axis of a 3D display: the axis range, where the other axis
' crosses, title and label placement, fonts, colours, pen style and tick marks. The typed
' constructor or SetBoundingBox loads a six-value box into three copies: the working range (dbl
' fields), the baseline (orig) and the override (new). UpdateAxisForExplosions then widens the
' working range from the baseline. The public X0..Z1 properties return the working or the override
' value, chosen per edge by a changed flag. Grid divisions, pen style and weight, and the cross-at
' value switch the same way through flags, so each flag must be set before its value. The Xml*
' properties turn fonts and colours into serializable forms, and the XML* properties expose the
' raw copies so a saved file restores all three.
Option Strict On
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAInterfaces

#Region "DataTypes"

''' <summary>
''' Namespace SYMENIA.SVSCAD 
''' </summary>
Namespace SVSCAD

#End Region

    ''' <summary> CADAXisSettings3D class</summary>
    ''' <remarks>Extends System.ICloneable</remarks>
    <Serializable()>
    Public Class CADAxisSettings3D
        Implements System.ICloneable


#Region "Properties"
        ''' <summary> boundingBox of axis for result map lat0,lon0,lat1,lon1,z0,z1  in defined projection)</summary>
        Dim dblX0 As Single
        Dim dblY0 As Single
        Dim dblZ0 As Single
        Dim dblX1 As Single
        Dim dblY1 As Single
        Dim dblZ1 As Single
        ''' <summary>
        ''' The orig fields keep the box exactly as loaded by the typed constructor or
        ''' SetBoundingBox. UpdateAxisForExplosions always adds its offsets to these rather than to
        ''' the working values, so each call replaces the previous widening instead of adding to it.
        ''' </summary>
        Dim origX0 As Single
        Dim origY0 As Single
        Dim origZ0 As Single
        Dim origX1 As Single
        Dim origY1 As Single
        Dim origZ1 As Single
        ''' <summary>
        ''' The new fields hold the override range. They start equal to the working range, and
        ''' X0..Z1 read or write them only while the matching changed flag is True.
        ''' UpdateAxisForExplosions overwrites them with the widened range as well, so a manual
        ''' override on an axis is replaced by the next widening of that axis.
        ''' </summary>
        Dim newX0 As Single
        Dim newY0 As Single
        Dim newZ0 As Single
        Dim newX1 As Single
        Dim newY1 As Single
        Dim newZ1 As Single
        ''' <summary> Axis type X=0, Y=1, Z=2</summary>
        '''<remarks>Done this way so the class can be int for the UI without casting</remarks>
        Public axisType As Integer
        ''' <summary>
        ''' Visibility defaults come from OtherSettings: the axis is shown and both grids are
        ''' hidden.
        ''' </summary>
        Dim blnShow As Boolean
        ''' <summary>
        ''' Division counts start at 5 and 2. These match the fixed values that MajorGrid and
        ''' MinorGrid report while their changed flags are False.
        ''' </summary>
        Dim intMajorGrid As Integer
        Dim intMinorGrid As Integer
        Dim blnShowMajorGrid As Boolean
        Dim blnShowMinorGrid As Boolean

        ''' <summary>
        ''' Both cross-at fields start at the low edge of another axis: Y0 for the X axis, X0 for
        ''' the Y axis and Z0 for the Z axis. CrossAtValue picks one of them by blnCrossAtChanged.
        ''' </summary>
        Dim dblCrossAt As Single
        Dim newCrossAt As Single
        ''' <summary>
        ''' Defaults to True in OtherSettings, and is read and written only through CrossAtMax here.
        ''' </summary>
        Dim blnCrossAtMax As Boolean

        Dim strAxisTitle As String = ""

        ''' <summary>
        ''' Title anchor coordinates. For the three known axis types, the TitleX0 and TitleY0
        ''' getters either recompute these from the current box before returning them or return
        ''' CrossAtValue instead.
        ''' </summary>
        Dim dblTitleX0 As Single
        Dim dblTitleY0 As Single
        Dim dblTitleZ0 As Single
        ''' <summary>
        ''' The fonts are created in OtherSettings. They are kept out of XML directly and are
        ''' carried through XmlTitleFont and XmlLabelFont.
        ''' </summary>
        Dim theTitleFont As System.Drawing.Font
        Dim theTitleFontFg As System.Drawing.Color
        ''' <summary>
        ''' The box and transparency flags start False through their initializers. OtherSettings
        ''' sets the two box flags False again and leaves the transparency flags untouched.
        ''' </summary>
        Dim blnTitleBox As Boolean = False
        Dim theTitleFontBg As System.Drawing.Color
        Dim blnTitleTransparent As Boolean = False


        Dim theLabelFont As System.Drawing.Font
        Dim theLabelFontFg As System.Drawing.Color
        Dim blnLabelBox As Boolean = False
        Dim theLabelFontBg As System.Drawing.Color

        Dim blnLabelTransparent As Boolean = False
        ''' <summary>
        ''' Label format starts as category "Number" with one decimal digit. labelDecimalSet stays
        ''' False until SetNumberOfDecimalDigits is assigned.
        ''' </summary>
        Dim labelFormatCategory As String
        Dim labelDecimalDigits As Integer
        Dim labelDecimalSet As Boolean = False
        ''' <summary>
        ''' Of the four label-position flags, only blnLabelAuto starts True. They are separate
        ''' Booleans, and nothing here forces only one of them to be True.
        ''' </summary>
        Dim blnLabelNone As Boolean
        Dim blnLabelAuto As Boolean
        Dim blnLabelLow As Boolean
        Dim blnLabelHigh As Boolean
        Dim dblLabelPositionAuto As Single
        Dim dblLabelPositionLow As Single
        Dim dblLabelPositionHigh As Single

        ''' <summary>
        ''' Axis mode starts as Auto. While blnAxisAuto is True, AxisPenStyle and AxisPenWeight
        ''' report SOLID and 1 and ignore writes, so AxisAuto must be cleared before a custom style
        ''' or width can be stored.
        ''' </summary>
        Dim blnAxisNone As Boolean
        Dim blnAxisAuto As Boolean
        Dim blnAxisCustom As Boolean
        Dim intAxisPenStyle As CADDEF.SYMENIA_LINE_STYLE
        Dim theAxisPenFg As System.Drawing.Color
        Dim intAxisPenWidth As Integer
        ''' <summary>
        ''' Tick lengths are set to 6 and 4 only by the typed constructor. An instance built with
        ''' the parameterless constructor keeps 0 for both until they are assigned.
        ''' </summary>
        Dim intMajorTickLen As Integer
        Dim intMajorTickWeight As Integer
        ''' <summary>
        ''' Tick placement defaults to crossing major ticks and inside minor ticks. As with the
        ''' label flags, each placement is its own Boolean.
        ''' </summary>
        Dim blnMajorTickNone As Boolean
        Dim blnMajorTickOutside As Boolean
        Dim blnMajorTickInside As Boolean
        Dim blnMajorTickCross As Boolean
        Dim intMinorTickLen As Integer
        Dim intMinorTickWeight As Integer
        Dim blnMinorTickNone As Boolean
        Dim blnMinorTickOutside As Boolean
        Dim blnMinorTickInside As Boolean
        Dim blnMinorTickCross As Boolean

        'flags to note if X0 etc change
        Dim blnX0Changed As Boolean
        ''' <summary>
        ''' Each flag switches one property. For X0..Z1 and CrossAtValue it chooses between the two
        ''' stored copies; for MajorGrid and MinorGrid it chooses between the stored count and a
        ''' fixed value. OtherSettings clears every flag except the Z pair, which starts False as a
        ''' field default.
        ''' </summary>
        Dim blnY0Changed As Boolean
        Dim blnZ0Changed As Boolean
        Dim blnX1Changed As Boolean
        Dim blnY1Changed As Boolean
        Dim blnZ1Changed As Boolean
        Dim blnMajorDivChanged As Boolean
        Dim blnMinorDivChanged As Boolean
        Dim blnCrossAtChanged As Boolean

        ''' <summary>
        ''' The offsets are percentages of the label text height, used as the gap between the axis
        ''' line and its labels or title. They default to 5 and 15, and their setters replace
        ''' anything outside -100..100 with those defaults.
        ''' </summary>
        Dim theLabelOffsetPercent As Single
        Dim theTitleOffsetPercent As Single
        ''' <summary>
        ''' No default is assigned, so the extra length starts at 0 until ExtraLength is set.
        ''' </summary>
        Dim intExtraLen As Integer
#End Region

#Region "Constructor"
        ''' <summary> standard constructor</summary>
        ''' <remarks>sets initial values</remarks>
        Public Sub New()
            'required for serialize
            OtherSettings()
        End Sub

        ''' <summary> Constructor with bounding box for 3D map image</summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal boundingBox() As Single, ByVal theType As Integer)

            ' The array must hold at least six values in the order X0, X1, Y0, Y1, Z0, Z1; fewer
            ' elements raise an IndexOutOfRangeException. For example, {0, 100, 0, 50, -5, 20}
            ' gives X 0..100, Y 0..50 and Z -5..20.
            dblX0 = boundingBox(0)
            dblX1 = boundingBox(1)
            dblY0 = boundingBox(2)
            dblY1 = boundingBox(3)
            dblZ0 = boundingBox(4)
            dblZ1 = boundingBox(5)


            ' All three copies start identical, so X0..Z1 return the same values whichever way the
            ' changed flags are set.
            origX0 = dblX0
            origX1 = dblX1
            origY0 = dblY0
            origY1 = dblY1
            origZ0 = dblZ0
            origZ1 = dblZ1

            newX0 = dblX0
            newX1 = dblX1
            newY0 = dblY0
            newY1 = dblY1
            newZ0 = dblZ0
            newZ1 = dblZ1

            ' axisType decides the default title, the cross-at value and the title anchor.
            ' SetBoundingBox repeats the same placement rules, so a change to one branch here
            ' should be matched there.
            axisType = theType
            Select Case axisType

                Case CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_X
                    strAxisTitle = "X"
                    ' The X axis meets the other axis at the lowest Y of the box.
                    dblCrossAt = dblY0
                    newCrossAt = dblCrossAt
                    ' The title sits at the middle of the X range, on the top Y edge. With X
                    ' 0..100 and Y 0..50 the anchor is (50, 50).
                    dblTitleX0 = dblX0 + (dblX1 - dblX0) / 2.0F
                    dblTitleY0 = dblY1
                    theTitleFontFg = System.Drawing.Color.Black
                    theAxisPenFg = System.Drawing.Color.Black
                    intMajorTickLen = 6
                    intMinorTickLen = 4

                Case CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_Y
                    strAxisTitle = "Y"
                    dblCrossAt = dblX0
                    newCrossAt = dblCrossAt
                    ' For the Y axis the title sits on the right X edge, halfway up. With X 0..100
                    ' and Y 0..50 the anchor is (100, 25).
                    dblTitleX0 = dblX1
                    dblTitleY0 = dblY0 + (dblY1 - dblY0) / 2.0F
                    theTitleFontFg = System.Drawing.Color.Black
                    theAxisPenFg = System.Drawing.Color.Black
                    intMajorTickLen = 6
                    intMinorTickLen = 4

                Case CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_Z
                    strAxisTitle = "Z"
                    ' The Z axis crosses at Z0, and its title anchors at the box corner (X0, Y0).
                    dblCrossAt = dblZ0
                    newCrossAt = dblCrossAt
                    dblTitleX0 = dblX0
                    dblTitleY0 = dblY0
                    theTitleFontFg = System.Drawing.Color.Black
                    theAxisPenFg = System.Drawing.Color.Black
                    intMajorTickLen = 6
                    intMinorTickLen = 4


                Case Else
                    ' An unknown type shows a stop message box, but construction goes on. The box
                    ' is still stored, the title stays empty, the colours keep their default
                    ' values, and OtherSettings still runs.
                    MessageBox.Show("WrongAxisType", GlobalSettings.Language.Translate("CADAxisSettings"), MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Select

            ' This runs after the Select so it can add the shared defaults. It does not assign the
            ' title colour, pen colour or tick lengths, so the values chosen above remain.
            OtherSettings()

        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Reloads all three copies from a new six-value array in the order X0, X1, Y0, Y1, Z0, Z1,
        ''' then recomputes the cross-at value and title anchor for the current axisType. Changed
        ''' flags, fonts, colours and ticks stay as they are. Any earlier widening or override
        ''' values are discarded, because new and orig are both reset to the new box.
        ''' </summary>
        Public Sub SetBoundingBox(ByVal boundingBox() As Single)
            dblX0 = boundingBox(0)
            dblX1 = boundingBox(1)
            dblY0 = boundingBox(2)
            dblY1 = boundingBox(3)
            dblZ0 = boundingBox(4)
            dblZ1 = boundingBox(5)

            origX0 = dblX0
            origX1 = dblX1
            origY0 = dblY0
            origY1 = dblY1
            origZ0 = dblZ0
            origZ1 = dblZ1

            newX0 = dblX0
            newX1 = dblX1
            newY0 = dblY0
            newY1 = dblY1
            newZ0 = dblZ0
            newZ1 = dblZ1

            ' Uses the same placement rules as the typed constructor, but without setting the
            ' title, colours or tick lengths.
            Select Case axisType

                Case CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_X
                    dblCrossAt = dblY0
                    newCrossAt = dblCrossAt
                    dblTitleX0 = dblX0 + (dblX1 - dblX0) / 2.0F
                    dblTitleY0 = dblY1

                Case CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_Y
                    dblCrossAt = dblX0
                    newCrossAt = dblCrossAt
                    dblTitleX0 = dblX1
                    dblTitleY0 = dblY0 + (dblY1 - dblY0) / 2.0F
                Case CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_Z
                    dblCrossAt = dblZ0
                    newCrossAt = dblCrossAt
                    dblTitleX0 = dblX0
                    dblTitleY0 = dblY0
                Case Else
                    MessageBox.Show("WrongAxisType", GlobalSettings.Language.Translate("CADAxisSettings"), MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Select
        End Sub

        ''' <summary> other settings default</summary>
        ''' <remarks>sets intial values for other members not set in constructor</remarks>
        Private Sub OtherSettings()
            SetAxisAutoColor()

            blnShow = True
            blnShowMajorGrid = False
            blnShowMinorGrid = False

            '<try to keep everything as percent as possible
            theLabelOffsetPercent = 5.0 'r % of the height of the associated label text as margin between axis line and labels (positions labels same distance from each axis line)
            theTitleOffsetPercent = 15.0 ''% of the height of the associated label text as margin between axis line and labels (positions labels same distance from each axis line)


            intMajorGrid = 5
            intMinorGrid = 2

            ' Each call creates fresh Font objects for the title and the label. Per the inline
            ' notes, the size is in pixels.
            theTitleFont = New Font("Arial", 11.0!, FontStyle.Regular) 'size is pixels not points
            blnTitleBox = False
            theTitleFontBg = System.Drawing.Color.White

            theLabelFont = New Font("Arial", 7!, FontStyle.Italic) 'size is pixels not points
            theLabelFontFg = System.Drawing.Color.Black
            blnLabelBox = False
            theLabelFontBg = System.Drawing.Color.White

            ' Labels default to numbers with one decimal digit, placed automatically.
            labelFormatCategory = "Number"
            labelDecimalDigits = 1
            blnLabelNone = False
            blnLabelAuto = True
            blnLabelLow = False
            blnLabelHigh = False

            blnAxisNone = False
            blnAxisAuto = True
            blnAxisCustom = False
            ' The stored pen style and width are visible only after AxisAuto is cleared.
            intAxisPenStyle = CADDEF.SYMENIA_LINE_STYLE.SOLID
            intAxisPenWidth = 1
            intMajorTickWeight = 1
            blnMajorTickNone = False
            blnMajorTickOutside = False
            blnMajorTickInside = False
            blnMajorTickCross = True
            intMinorTickWeight = 1
            blnMinorTickNone = False
            blnMinorTickOutside = False
            blnMinorTickInside = True
            blnMinorTickCross = False

            ' Clearing these flags makes X0..Y1, MajorGrid, MinorGrid and CrossAtValue start out
            ' reading the working or fixed values.
            blnX0Changed = False
            blnX1Changed = False
            blnY0Changed = False
            blnY1Changed = False
            blnMajorDivChanged = False
            blnMinorDivChanged = False

            blnCrossAtChanged = False
            blnCrossAtMax = True

        End Sub


        ''' <summary> Update bounding box of 3D display to accommodate explosions</summary>
        ''' <remarks></remarks>
        Public Sub UpdateAxisForExplosions(ByVal theType As Integer, ByVal minVal As Single, ByVal maxVal As Single)
            ' The case is chosen by the theType argument, not by this instance's axisType, so any
            ' of the three ranges can be widened on any axis object. An unknown type changes
            ' nothing.
            Select Case theType

                Case CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_X

                    ' The offsets are added to the original edges. With origX0 = 0, origX1 = 100,
                    ' minVal = -10 and maxVal = 15, the range becomes -10..115; calling again with
                    ' 0 and 0 restores 0..100. A negative minVal and a positive maxVal widen the
                    ' range; other signs shift or shrink it.
                    dblX0 = origX0 + minVal
                    dblX1 = origX1 + maxVal

                    ' The override copy is overwritten too, so X0 and X1 return the widened range
                    ' whether or not their changed flags are set.
                    newX0 = dblX0
                    newX1 = dblX1


                Case CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_Y
                    ' Same rule for Y: origY0 = 0, origY1 = 50, minVal = -5 and maxVal = 5 give
                    ' -5..55.
                    dblY0 = origY0 + minVal
                    dblY1 = origY1 + maxVal

                    newY0 = dblY0
                    newY1 = dblY1

                Case CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_Z

                    ' Same rule for Z, again working from the stored baseline, so repeated calls
                    ' do not add up.
                    dblZ0 = origZ0 + minVal
                    dblZ1 = origZ1 + maxVal

                    newZ0 = dblZ0
                    newZ1 = dblZ1

            End Select
        End Sub

        '<summary> Auto axis color assigned based on axisType</summary>
        '<revision>07Feb09</revision>
        Private Function SetAxisAutoColor() As System.Drawing.Color
            ' Maps X to red, Y to green and Z to blue. For any other axisType no Return runs, and
            ' the function yields the default Color value.
            Select Case axisType
                Case CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_X
                    Return System.Drawing.Color.Red
                Case CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_Y
                    Return System.Drawing.Color.Green
                Case CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_Z
                    Return System.Drawing.Color.Blue
            End Select
        End Function
        ''' <summary>
        ''' Clones Object
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Clone() As Object Implements System.ICloneable.Clone

            ' Copying is handed to Miscelllaneous.CloneObject, and the result is cast back with
            ' DirectCast. A result of any other type raises an InvalidCastException here rather
            ' than at the caller.
            Clone = DirectCast(SYMENIA.SYMENIAUtilities.Miscelllaneous.CloneObject(Me), CADAxisSettings3D)
        End Function


        ''' <summary>x0 changed in setting file so axis x0 prperty will be ignored and newx0 used instead</summary>
        Public Property X0Changed() As Boolean
            Get
                ' X0 reads this flag to decide between newX0 and dblX0. Set it before assigning
                ' X0, or the value goes into the other copy.
                Return Me.blnX0Changed
            End Get
            Set(ByVal value As Boolean)
                Me.blnX0Changed = value
            End Set
        End Property

        ''' <summary>
        ''' Y0 reads this flag to choose between newY0 and dblY0.
        ''' </summary>
        Public Property Y0Changed() As Boolean
            Get
                Return Me.blnY0Changed
            End Get
            Set(ByVal value As Boolean)
                Me.blnY0Changed = value
            End Set
        End Property

        ''' <summary>
        ''' Z0 reads this flag to choose between newZ0 and dblZ0. OtherSettings does not clear it.
        ''' </summary>
        Public Property Z0Changed() As Boolean
            Get
                Return Me.blnZ0Changed
            End Get
            Set(ByVal value As Boolean)
                Me.blnZ0Changed = value
            End Set
        End Property


        ''' <summary>
        ''' X1 reads this flag to choose between newX1 and dblX1.
        ''' </summary>
        Public Property X1Changed() As Boolean
            Get
                Return Me.blnX1Changed
            End Get
            Set(ByVal value As Boolean)
                Me.blnX1Changed = value
            End Set
        End Property

        ''' <summary>
        ''' Y1 reads this flag to choose between newY1 and dblY1.
        ''' </summary>
        Public Property Y1Changed() As Boolean
            Get
                Return Me.blnY1Changed
            End Get
            Set(ByVal value As Boolean)
                Me.blnY1Changed = value
            End Set
        End Property

        ''' <summary>
        ''' Z1 reads this flag to choose between newZ1 and dblZ1. OtherSettings does not clear it.
        ''' </summary>
        Public Property Z1Changed() As Boolean
            Get
                Return Me.blnZ1Changed
            End Get
            Set(ByVal value As Boolean)
                Me.blnZ1Changed = value
            End Set
        End Property

        ''' <summary>
        ''' While this is False, MajorGrid reports the fixed value 5 and ignores assignments.
        ''' </summary>
        Public Property MajorDivChanged() As Boolean
            Get
                Return Me.blnMajorDivChanged
            End Get
            Set(ByVal value As Boolean)
                Me.blnMajorDivChanged = value
            End Set
        End Property

        ''' <summary>
        ''' While this is False, MinorGrid reports the fixed value 2 and ignores assignments.
        ''' </summary>
        Public Property MinorDivChanged() As Boolean
            Get
                Return Me.blnMinorDivChanged
            End Get
            Set(ByVal value As Boolean)
                Me.blnMinorDivChanged = value
            End Set
        End Property

        ''' <summary>
        ''' Selects the cross-at storage. Unlike X0..Z1, True selects dblCrossAt and False selects
        ''' newCrossAt.
        ''' </summary>
        Public Property CrossAtChanged() As Boolean
            Get
                Return Me.blnCrossAtChanged
            End Get
            Set(ByVal value As Boolean)
                Me.blnCrossAtChanged = value
            End Set
        End Property
        ''' <summary> withe X0 from the visible box or the original, based on if it was manually changed</summary>
        ''' <remarks></remarks>
        Public Property X0() As Single
            Get
                ' Reads and writes both follow the flag, so a value stored under one setting is
                ' hidden under the other. For example, with both copies 0 and the flag False, X0 =
                ' 5 sets dblX0; after the flag turns True, X0 returns 0 until newX0 is set.
                If Me.blnX0Changed Then
                    Return newX0
                Else
                    Return dblX0
                End If
            End Get
            Set(ByVal value As Single)
                If Me.blnX0Changed Then
                    newX0 = value
                Else
                    dblX0 = value
                End If
            End Set
        End Property

        ''' <summary> withe Y0 from the visible box or the original, based on if it was manually changed</summary>
        ''' <remarks></remarks>
        Public Property Y0() As Single
            Get
                ' Same switch as X0, between newY0 and dblY0.
                If Me.blnY0Changed Then
                    Return newY0
                Else
                    Return dblY0
                End If
            End Get
            Set(ByVal value As Single)
                If Me.blnY0Changed Then
                    newY0 = value
                Else
                    dblY0 = value
                End If
            End Set
        End Property

        ''' <summary> withe Z0 from the visible box or the original, based on if it was manually changed</summary>
        ''' <remarks></remarks>
        Public Property Z0() As Single
            Get
                ' Same switch as X0, between newZ0 and dblZ0.
                If Me.blnZ0Changed Then
                    Return newZ0
                Else
                    Return dblZ0
                End If
            End Get
            Set(ByVal value As Single)
                If Me.blnZ0Changed Then
                    newZ0 = value
                Else
                    dblZ0 = value
                End If
            End Set
        End Property

        ''' <summary> withe X1 from the visible box or the original, based on if it was manually changed</summary>
        ''' <remarks></remarks>
        Public Property X1() As Single
            Get
                ' Same switch as X0, between newX1 and dblX1.
                If Me.blnX1Changed Then
                    Return newX1
                Else
                    Return dblX1
                End If
            End Get
            Set(ByVal value As Single)
                If Me.blnX1Changed Then
                    newX1 = value
                Else
                    dblX1 = value
                End If
            End Set
        End Property

        ''' <summary> withe Y1 from the visible box or the original, based on if it was manually changed</summary>
        ''' <remarks></remarks>
        Public Property Y1() As Single
            Get
                ' Same switch as X0, between newY1 and dblY1.
                If Me.blnY1Changed Then
                    Return newY1
                Else
                    Return dblY1
                End If
            End Get
            Set(ByVal value As Single)
                If Me.blnY1Changed Then
                    newY1 = value
                Else
                    dblY1 = value
                End If
            End Set
        End Property


        ''' <summary> withe Z1 from the visible box or the original, based on if it was manually changed</summary>
        ''' <remarks></remarks>
        Public Property Z1() As Single
            Get
                ' Same switch as X0, between newZ1 and dblZ1.
                If Me.blnZ1Changed Then
                    Return newZ1
                Else
                    Return dblZ1
                End If
            End Get
            Set(ByVal value As Single)
                If Me.blnZ1Changed Then
                    newZ1 = value
                Else
                    dblZ1 = value
                End If
            End Set
        End Property

        Public Property ShowAxis() As Boolean
            Get
                Return blnShow
            End Get
            Set(ByVal Value As Boolean)
                blnShow = Value
            End Set
        End Property


        '<summary> Visible Grid on 2D axis</summary>
        '<revision>07Feb09</revision>
        Public Property ShowMajorGrid() As Boolean
            Get
                Return blnShowMajorGrid
            End Get
            Set(ByVal Value As Boolean)
                blnShowMajorGrid = Value
            End Set
        End Property

        '<summary> Visible Grid on 2D axis</summary>
        '<revision>07Feb09</revision>
        Public Property ShowMinorGrid() As Boolean
            Get
                Return blnShowMinorGrid
            End Get
            Set(ByVal Value As Boolean)
                blnShowMinorGrid = Value
            End Set
        End Property
        Public Property MajorGrid() As Integer
            Get
                ' The stored intMajorGrid can only be seen while MajorDivChanged is True.
                ' Otherwise the getter returns 5 whatever the field holds, and the setter drops
                ' the value, so set MajorDivChanged first.
                If Me.blnMajorDivChanged Then
                    Return intMajorGrid
                Else
                    Return 5
                End If
            End Get
            Set(ByVal Value As Integer)
                If Me.blnMajorDivChanged Then
                    intMajorGrid = Value
                End If
            End Set
        End Property
        Public Property MinorGrid() As Integer
            Get
                ' Same rule as MajorGrid, with 2 as the fixed value when MinorDivChanged is False.
                If Me.blnMinorDivChanged Then
                    Return intMinorGrid
                Else
                    Return 2
                End If
            End Get
            Set(ByVal Value As Integer)
                If Me.blnMinorDivChanged Then

                    intMinorGrid = Value

                End If
            End Set
        End Property

        '<summary> value where the other axis crosses</summary>
        '<revision>17Feb09</revision>
        Public Property CrossAtValue() As Single
            Get
                ' Both fields start with the same value after construction or SetBoundingBox. They
                ' only differ once one of them is written while the flag selects it.
                If blnCrossAtChanged Then
                    Return dblCrossAt
                Else
                    Return newCrossAt
                End If
            End Get
            Set(ByVal value As Single)
                If blnCrossAtChanged Then
                    dblCrossAt = value
                Else
                    newCrossAt = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The title text is "X", "Y" or "Z" from the typed constructor, and empty for the
        ''' parameterless constructor or an unknown type.
        ''' </summary>
        Public Property AxisTitle() As String
            Get
                Return strAxisTitle
            End Get
            Set(ByVal Value As String)
                strAxisTitle = Value
            End Set
        End Property
        Public Property TitleX0() As Single
            Get
                Dim ReturnVal As Single
                ' For the Y axis, the title's X position is the cross-at value, so reading or
                ' writing TitleX0 goes through CrossAtValue and its flag.
                If Me.axisType = CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_Y Then
                    ReturnVal = Me.CrossAtValue
                ElseIf (Me.axisType = CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_X) Then
                    ' For X, the anchor is recomputed on every read from the current X0 and X1,
                    ' which honour the changed flags. For example, X0 = -10 and X1 = 115 give
                    ' 52.5. A value stored by the setter is replaced on the next read.
                    Me.dblTitleX0 = Me.X0 + ((Me.X1 - Me.X0) / 2.0F)
                    ReturnVal = Me.dblTitleX0
                ElseIf (Me.axisType = CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_Z) Then
                    ' For Z, the title's X position follows the current X0.
                    Me.dblTitleX0 = Me.X0
                    ReturnVal = Me.dblTitleX0
                End If
                ' For an axisType outside the three cases, ReturnVal keeps its default of 0.
                Return ReturnVal
            End Get
            Set(ByVal Value As Single)
                ' Writes for the X and Z axes land in dblTitleX0, which the getter recomputes for
                ' those types.
                If Me.axisType = CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_Y Then
                    Me.CrossAtValue = Value
                Else

                    Me.dblTitleX0 = Value

                End If
            End Set
        End Property
        Public Property TitleY0() As Single
            Get
                Dim retVar As Single
                If Me.axisType = CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_X Then
                    ' For the X axis, the title's Y position is the cross-at value, read and
                    ' written through CrossAtValue.
                    retVar = Me.CrossAtValue
                Else
                    If Me.axisType = CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_Y Then
                        ' For Y, the midpoint of the current Y range is used: Y0 = 0 and Y1 = 50
                        ' give 25. It is recomputed on every read.
                        Me.dblTitleY0 = Me.Y0 + ((Me.Y1 - Me.Y0) / 2.0F)
                        retVar = (Me.dblTitleY0)
                    Else
                        If (Me.axisType = CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_Z) Then
                            ' For Z, the title's Y position follows the current Y0.
                            Me.dblTitleY0 = Me.Y0
                            retVar = Me.dblTitleY0
                        End If
                    End If
                End If
                Return retVar
            End Get
            Set(ByVal Value As Single)
                ' This mirrors the getter: for the X axis the value goes to CrossAtValue, and for
                ' other types to dblTitleY0.
                If Me.axisType = CADDEF.SYMENIA_AXIS_TYPE.SYMENIA_AXIS_X Then
                    Me.CrossAtValue = Value
                Else
                    Me.dblTitleY0 = Value
                End If
            End Set

        End Property

        Public Property ShowTitleBox() As Boolean
            Get
                Return blnTitleBox
            End Get
            Set(ByVal Value As Boolean)
                blnTitleBox = Value
            End Set
        End Property

        Public Property TitleTransparent() As Boolean
            Get
                Return blnTitleTransparent
            End Get
            Set(ByVal Value As Boolean)
                blnTitleTransparent = Value
            End Set
        End Property

        Public Property LabelOffsetPercent() As Single

            Get
                Return Me.theLabelOffsetPercent
            End Get
            Set(ByVal value As Single)
                ' Out-of-range input falls back to the default 5 instead of being clamped. 150
                ' becomes 5, while -100 and 100 are kept as given.
                If value < -100 Or value > 100 Then value = 5
                Me.theLabelOffsetPercent = value

            End Set
        End Property

        Public Property TitleOffsetPercent() As Single

            Get
                Return Me.theTitleOffsetPercent
            End Get
            Set(ByVal value As Single)
                ' Same rule with a fallback of 15. For example, -120 becomes 15.
                If value < -100 Or value > 100 Then value = 15
                Me.theTitleOffsetPercent = value

            End Set
        End Property

        Public Property ShowLabelBox() As Boolean
            Get
                Return blnLabelBox
            End Get
            Set(ByVal Value As Boolean)
                blnLabelBox = Value
            End Set
        End Property

        Public Property LabelTransparent() As Boolean
            Get
                Return blnLabelTransparent
            End Get
            Set(ByVal Value As Boolean)
                blnLabelTransparent = Value
            End Set
        End Property

        Public Property LabelCategory() As String
            Get
                Return labelFormatCategory
            End Get
            Set(ByVal Value As String)
                labelFormatCategory = Value
            End Set
        End Property

        ''' <summary> Number of digits after decimal point for number labels</summary>
        ''' <remarks></remarks>
        Public Property NumberDecimalDigits() As Integer
            Get
                ' The digit count defaults to 1 from OtherSettings.
                Return labelDecimalDigits
            End Get
            Set(ByVal Value As Integer)
                labelDecimalDigits = Value
            End Set
        End Property

        ''' <summary> Number of digits after decimal point for number labels manually set</summary>
        ''' <remarks></remarks>
        Public Property SetNumberOfDecimalDigits() As Boolean
            Get
                ' Records only whether the digit count was chosen by hand; the count itself lives
                ' in NumberDecimalDigits.
                Return labelDecimalSet
            End Get
            Set(ByVal Value As Boolean)
                labelDecimalSet = Value
            End Set
        End Property

        Public Property LabelNone() As Boolean
            Get
                Return blnLabelNone
            End Get
            Set(ByVal Value As Boolean)
                blnLabelNone = Value
            End Set
        End Property

        Public Property LabelAuto() As Boolean
            Get
                Return blnLabelAuto
            End Get
            Set(ByVal Value As Boolean)
                blnLabelAuto = Value
            End Set
        End Property
        Public Property LabelLow() As Boolean
            Get
                Return blnLabelLow
            End Get
            Set(ByVal Value As Boolean)
                blnLabelLow = Value

            End Set
        End Property


        Public Property LabelHigh() As Boolean
            Get
                Return blnLabelHigh
            End Get
            Set(ByVal Value As Boolean)
                blnLabelHigh = Value

            End Set

        End Property
        Public Property AxisNone() As Boolean
            Get
                Return blnAxisNone
            End Get
            Set(ByVal Value As Boolean)
                blnAxisNone = Value
            End Set
        End Property

        Public Property AxisAuto() As Boolean
            Get
                Return blnAxisAuto
            End Get
            Set(ByVal Value As Boolean)
                blnAxisAuto = Value
            End Set
        End Property

        Public Property AxisCustom() As Boolean
            Get
                Return blnAxisCustom
            End Get
            Set(ByVal Value As Boolean)
                blnAxisCustom = Value
            End Set
        End Property

        Public Property AxisPenStyle() As CADDEF.SYMENIA_LINE_STYLE
            Get
                ' While AxisAuto is True, this reports SOLID and ignores writes, leaving
                ' intAxisPenStyle unchanged until AxisAuto is cleared.
                If Me.blnAxisAuto <> True Then
                    Return intAxisPenStyle
                Else
                    Return CADDEF.SYMENIA_LINE_STYLE.SOLID
                End If
            End Get
            Set(ByVal Value As CADDEF.SYMENIA_LINE_STYLE)
                If Me.blnAxisAuto <> True Then
                    intAxisPenStyle = Value
                End If
            End Set
        End Property

        Public Property AxisPenWeight() As Integer
            Get
                ' Same rule for the pen width, with 1 as the value reported in auto mode.
                If Me.blnAxisAuto <> True Then
                    Return intAxisPenWidth
                Else
                    Return 1
                End If
            End Get
            Set(ByVal Value As Integer)
                If blnAxisAuto <> True Then
                    intAxisPenWidth = Value
                End If
            End Set
        End Property

        Public Property MajorTickLen() As Integer
            Get
                Return intMajorTickLen
            End Get
            Set(ByVal Value As Integer)
                intMajorTickLen = Value
            End Set
        End Property

        Public Property MajorTickWeight() As Integer
            Get
                Return intMajorTickWeight
            End Get
            Set(ByVal Value As Integer)
                intMajorTickWeight = Value
            End Set
        End Property

        Public Property MajorTickNone() As Boolean
            Get
                Return blnMajorTickNone
            End Get
            Set(ByVal Value As Boolean)
                blnMajorTickNone = Value
            End Set
        End Property

        Public Property MajorTickOutside() As Boolean
            Get
                Return blnMajorTickOutside
            End Get
            Set(ByVal Value As Boolean)
                blnMajorTickOutside = Value
            End Set
        End Property


        Public Property MajorTickInside() As Boolean
            Get
                Return blnMajorTickInside
            End Get
            Set(ByVal Value As Boolean)
                blnMajorTickInside = Value
            End Set
        End Property


        Public Property MajorTickCross() As Boolean
            Get
                Return blnMajorTickCross
            End Get
            Set(ByVal Value As Boolean)
                blnMajorTickCross = Value
            End Set
        End Property

        Public Property MinorTickLen() As Integer
            Get
                Return intMinorTickLen
            End Get
            Set(ByVal Value As Integer)
                intMinorTickLen = Value
            End Set
        End Property

        Public Property MinorTickWeight() As Integer
            Get
                Return intMinorTickWeight
            End Get
            Set(ByVal Value As Integer)
                intMinorTickWeight = Value
            End Set
        End Property

        Public Property MinorTickNone() As Boolean
            Get
                Return blnMinorTickNone
            End Get
            Set(ByVal Value As Boolean)
                blnMinorTickNone = Value
            End Set
        End Property

        Public Property MinorTickOutside() As Boolean
            Get
                Return blnMinorTickOutside
            End Get
            Set(ByVal Value As Boolean)
                blnMinorTickOutside = Value
            End Set
        End Property


        Public Property MinorTickInside() As Boolean
            Get
                Return blnMinorTickInside
            End Get
            Set(ByVal Value As Boolean)
                blnMinorTickInside = Value
            End Set
        End Property


        Public Property MinorTickCross() As Boolean
            Get
                Return blnMinorTickCross
            End Get
            Set(ByVal Value As Boolean)
                blnMinorTickCross = Value
            End Set
        End Property


        ''' <summary> Axes may be extended to ot go to the grid or edge of display</summary>
        ''' <value>Integer</value>
        ''' <returns>Integer</returns>
        ''' <remarks></remarks>
        Public Property ExtraLength() As Integer
            Get
                ' Extra axis length beyond the range; it is stored and returned without any check.
                Return intExtraLen
            End Get
            Set(ByVal value As Integer)
                intExtraLen = value
            End Set
        End Property


        Public Property CrossAtMax() As Boolean
            Get
                Return Me.blnCrossAtMax
            End Get
            Set(ByVal value As Boolean)
                Me.blnCrossAtMax = value
            End Set
        End Property
        ''' <summary>
        ''' The Font itself is kept out of XML. XmlTitleFont carries it as an XmlFont under the
        ''' element name TitleFont.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property TitleFont() As System.Drawing.Font
            Get
                Return theTitleFont
            End Get
            Set(ByVal Value As System.Drawing.Font)
                theTitleFont = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlElement("TitleFont")>
        Public Property XmlTitleFont() As SYMENIA.SYMENIAUtilities.SVSXMLHelper.XmlFont
            Get
                ' The current font is converted each time this is read. On load, the XmlFont is
                ' converted back and stored through TitleFont.
                Return SYMENIA.SYMENIAUtilities.SVSXMLHelper.SerializeFont(TitleFont)
            End Get
            Set(ByVal value As SYMENIA.SYMENIAUtilities.SVSXMLHelper.XmlFont)
                TitleFont = SYMENIA.SYMENIAUtilities.SVSXMLHelper.DeserializeFont(value)
            End Set
        End Property
        ''' <summary>
        ''' Handled the same way as the title font, under the element name LabelFont.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property LabelFont() As System.Drawing.Font
            Get
                Return theLabelFont
            End Get
            Set(ByVal Value As System.Drawing.Font)
                theLabelFont = Value
            End Set
        End Property
        <System.Xml.Serialization.XmlElement("LabelFont")>
        Public Property XmlLabelFont() As SYMENIA.SYMENIAUtilities.SVSXMLHelper.XmlFont
            Get
                Return SYMENIA.SYMENIAUtilities.SVSXMLHelper.SerializeFont(LabelFont)
            End Get
            Set(ByVal value As SYMENIA.SYMENIAUtilities.SVSXMLHelper.XmlFont)
                LabelFont = SYMENIA.SYMENIAUtilities.SVSXMLHelper.DeserializeFont(value)
            End Set
        End Property

        ''' <summary> text fg color for title text</summary>
        ''' <revision>07Feb09</revision>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property TitleFontColor() As System.Drawing.Color
            Get
                Return theTitleFontFg
            End Get
            Set(ByVal Value As System.Drawing.Color)
                theTitleFontFg = Value
            End Set
        End Property
        <System.Xml.Serialization.XmlElement("TitleFontColor")>
        Public Property XmlTitleFontColor() As String
            Get
                ' The colour is written to XML as a string by SerializeColor and read back through
                ' DeserializeColor into TitleFontColor.
                Return SYMENIA.SYMENIAUtilities.SVSXMLHelper.SerializeColor(TitleFontColor)
            End Get
            Set(ByVal value As String)
                TitleFontColor = SYMENIA.SYMENIAUtilities.SVSXMLHelper.DeserializeColor(value)
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()>
        Public Property TitleFillColor() As System.Drawing.Color
            Get
                Return theTitleFontBg
            End Get
            Set(ByVal Value As System.Drawing.Color)
                theTitleFontBg = Value
            End Set
        End Property
        <System.Xml.Serialization.XmlElement("TitleFillColor")>
        Public Property XmlTitleFillColor() As String
            Get
                ' The title fill colour follows the same string conversion, defaulting to white
                ' from OtherSettings.
                Return SYMENIA.SYMENIAUtilities.SVSXMLHelper.SerializeColor(TitleFillColor)
            End Get
            Set(ByVal value As String)
                TitleFillColor = SYMENIA.SYMENIAUtilities.SVSXMLHelper.DeserializeColor(value)
            End Set
        End Property
        ''' <summary> text fg color for label text</summary>
        ''' <revision>07Feb09</revision>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property LabelFontColor() As System.Drawing.Color
            Get
                Return theLabelFontFg
            End Get
            Set(ByVal Value As System.Drawing.Color)
                theLabelFontFg = Value
            End Set
        End Property
        <System.Xml.Serialization.XmlElement("LabelFontColor")>
        Public Property XmlLabelFontColor() As String
            Get
                ' The label text colour follows the same string conversion; OtherSettings sets it
                ' to black.
                Return SYMENIA.SYMENIAUtilities.SVSXMLHelper.SerializeColor(LabelFontColor)
            End Get
            Set(ByVal value As String)
                LabelFontColor = SYMENIA.SYMENIAUtilities.SVSXMLHelper.DeserializeColor(value)
            End Set
        End Property

        '<summary> TextBackground for labels </summary>
        '<revision>29Aug14</revision>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property LabelFillColor() As System.Drawing.Color
            Get
                Return theLabelFontBg
            End Get
            Set(ByVal Value As System.Drawing.Color)
                theLabelFontBg = Value
            End Set
        End Property
        <System.Xml.Serialization.XmlElement("LabelFillColor")>
        Public Property XmlLabelFillColor() As String
            Get
                ' The label fill colour follows the same string conversion, defaulting to white.
                Return SYMENIA.SYMENIAUtilities.SVSXMLHelper.SerializeColor(LabelFillColor)
            End Get
            Set(ByVal value As String)
                LabelFillColor = SYMENIA.SYMENIAUtilities.SVSXMLHelper.DeserializeColor(value)
            End Set
        End Property

        '<summary> pen fg color for axis </summary>
        '<revision>07Feb09</revision>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property AxisPenColor() As System.Drawing.Color
            Get
                If blnAxisAuto Then  'color not set properly on initial construction so do bandaid fix
                    Return theAxisPenFg
                Else
                    SetAxisAutoColor()
                    Return theAxisPenFg
                End If
            End Get
            Set(ByVal Value As System.Drawing.Color)
                ' The setter stores the colour whatever the AxisAuto setting.
                theAxisPenFg = Value
            End Set
        End Property
        <System.Xml.Serialization.XmlElement("AxisPenColor")>
        Public Property XmlAxisPenColor() As String
            Get
                ' Saving reads through AxisPenColor, and loading writes through it, so the pen
                ' colour round-trips as a string.
                Return SYMENIA.SYMENIAUtilities.SVSXMLHelper.SerializeColor(AxisPenColor)
            End Get
            Set(ByVal value As String)
                AxisPenColor = SYMENIA.SYMENIAUtilities.SVSXMLHelper.DeserializeColor(value)
            End Set
        End Property

#End Region
#Region "XMLAccess private variables"
        ''' <summary>bounding box of lidar data org format for BL file</summary>
        Public Property XMLOriginalX0() As Single
            Get
                ' These properties bypass the changed flags and expose each copy of the box
                ' directly. A saved file therefore restores the baseline, working and override
                ' ranges separately, and UpdateAxisForExplosions keeps widening from the restored
                ' baseline.
                Return origX0
            End Get
            Set(ByVal value As Single)
                origX0 = value
            End Set
        End Property
        Public Property XMLOriginalY0() As Single
            Get
                Return origY0
            End Get
            Set(ByVal value As Single)
                origY0 = value
            End Set
        End Property
        Public Property XMLOriginalZ0() As Single
            Get
                Return origZ0
            End Get
            Set(ByVal value As Single)
                origZ0 = value
            End Set
        End Property
        Public Property XMLOriginalX1() As Single
            Get
                Return origX1
            End Get
            Set(ByVal value As Single)
                origX1 = value
            End Set
        End Property
        Public Property XMLOriginalY1() As Single
            Get
                Return origY1
            End Get
            Set(ByVal value As Single)
                origY1 = value
            End Set
        End Property
        Public Property XMLOriginalZ1() As Single
            Get
                Return origZ1
            End Get
            Set(ByVal value As Single)
                origZ1 = value
            End Set
        End Property

        ''' <summary>
        ''' These give raw access to the working range, which X0..Z1 return while their changed
        ''' flags are False.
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

        Public Property XMLdblZ0() As Single
            Get
                Return dblZ0
            End Get
            Set(ByVal value As Single)
                dblZ0 = value
            End Set
        End Property

        Public Property XMLdblZ1() As Single
            Get
                Return dblZ1
            End Get
            Set(ByVal value As Single)
                dblZ1 = value
            End Set
        End Property

        ''' <summary>
        ''' These give raw access to the override range. Values loaded here only show through X0..Z1
        ''' for edges whose changed flag is True.
        ''' </summary>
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

        Public Property XMLnewZ0() As Single
            Get
                Return newZ0
            End Get
            Set(ByVal value As Single)
                newZ0 = value
            End Set
        End Property

        Public Property XMLnewZ1() As Single
            Get
                Return newZ1
            End Get
            Set(ByVal value As Single)
                newZ1 = value
            End Set
        End Property
#End Region

    End Class
#Region "DataTypes"

End Namespace
#End Region
