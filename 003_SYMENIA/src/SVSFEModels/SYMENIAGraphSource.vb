' Holds everything needed to draw one chart: per-series point lists and per-series styling lists,
' plus per-axis settings (log scale, automatic flag, min/max, label, units, size, grid divisions
' and pen styles), title, footnote and legend options. Callers create or clear the object, append
' series and style entries through the Add methods, set properties, and then the drawing code
' reads everything back through the Get and Series properties. The per-series lists are parallel
' by position: entry n of each list belongs to the n-th series added, and nothing here checks that
' the lists stay the same length. NumberOfSeries and MaxPoints are plain counters that the Add
' methods never update. Two conversion helpers turn small integer codes into a GDI+ DashStyle or
' into red, green and blue components.
Namespace SVSFEModels
Public Class SYMENIAGraphSource

    ' Class defining a data source for a graph. 

    ' Graph Type
    Private bln2D As Boolean = True

    ' Private variables

    Private iSeries As Integer
    ''' <summary>
    ''' Stored only; Initialize sets it back to 0, and AddASeries does not change it.
    ''' </summary>
    Private intMaxPoints As Integer
    ''' <summary>
    ''' Each style list gets one boxed entry per Add call, in call order, so its index matches a
    ''' series only if the caller adds one entry per series in the same order as AddASeries.
    ''' </summary>
    Private arrLineType As ArrayList
    Private arrColor As ArrayList
    Private arrMarkerType As ArrayList
    Private arrGalleryType As ArrayList
    Private arrMarkerPointSize As ArrayList
    Private arrLineWidth As ArrayList
    Private arrSeriesLabelLocation As ArrayList
    Private arrSeriesLabelFillStyle As ArrayList
    Private arrSeriesLabelFrameStyle As ArrayList
    ''' <summary>
    ''' A list of lists: each element is the ArrayList passed to AddASeries for one series, held by
    ''' reference rather than copied.
    ''' </summary>
    Private arrXs As ArrayList
    Private arrYs As ArrayList
    Private arrZs As ArrayList
    Private arrLegend As ArrayList
    Private arrSeriesLabel As ArrayList


    ''' <summary>
    ''' The three log flags can be set together through SetAxisType or one at a time through LogX,
    ''' LogY and LogZ; Initialize does not reset them.
    ''' </summary>
    Private blnLogX As Boolean
    Private blnLogY As Boolean
    Private blnLogZ As Boolean

    ''' <summary>
    ''' Default False, and Initialize leaves them as they are.
    ''' </summary>
    Private blnAutomaticX As Boolean
    Private blnAutomaticY As Boolean
    Private blnAutomaticZ As Boolean

    ''' <summary>
    ''' Axis limits default to 0 and keep their values across clear, because Initialize does not
    ''' touch them.
    ''' </summary>
    Private sngMinX As Single
    Private sngMinY As Single
    Private sngMinZ As Single
    Private sngMaxX As Single
    Private sngMaxY As Single
    Private sngMaxZ As Single

    ''' <summary>
    ''' Initialize turns the legend and all three axes back on.
    ''' </summary>
    Private blnShowLegend As Boolean
    Private blnShowAxisX As Boolean
    Private blnShowAxisY As Boolean
    Private blnShowAxisZ As Boolean

    Private strTitle As String
    Private strFootNote As String

    Private strLabelX As String
    Private strLabelY As String
    Private strLabelZ As String

    Private strUnitsX As String
    Private strUnitsY As String
    Private strUnitsZ As String

    ''' <summary>
    ''' Sizes default to 0 and are only stored here; nothing in this class reads them.
    ''' </summary>
    Private intSizeTitle As Integer
    Private intSizeLabelX As Integer
    Private intSizeLabelY As Integer
    Private intSizeLabelZ As Integer

    ''' <summary>
    ''' An integer code passed through unchanged; this class gives it no meaning.
    ''' </summary>
    Private intLegendPosition As Integer

    ''' <summary>
    ''' Grid pen styles are kept as raw integers; this class does not run them through
    ''' Convert_LineStyle.
    ''' </summary>
    Private intXMajorGridPenStyle As Integer
    Private intXMinorGridPenStyle As Integer
    Private intYMajorGridPenStyle As Integer
    Private intYMinorGridPenStyle As Integer
    Private intZMajorGridPenStyle As Integer
    Private intZMinorGridPenStyle As Integer

    ''' <summary>
    ''' Only the X axis has a type option; Initialize resets it to NONE.
    ''' </summary>
    Enum AXISTYPEOPTION
        NONE
        TIME
        STAGE
        STANDARD_PRESSURE_RANGE
        LS_STRESS
        SKEMPTON_FUNCTION
    End Enum

    Private theXAxisTypeOption As AXISTYPEOPTION

    ''' <summary>
    ''' Major and minor division counts are stored per axis and default to 0.
    ''' </summary>
    Private intMajorGridDivX As Integer
    Private intMajorGridDivY As Integer
    Private intMajorGridDivZ As Integer

    Private intMinorGridDivX As Integer
    Private intMinorGridDivY As Integer
    Private intMinorGridDivZ As Integer

    ''' <summary>
    ''' Initialize must run before any Add method, because the lists are created there; without it
    ''' the first Add would throw a NullReferenceException.
    ''' </summary>
    Public Sub New()
        Call Initialize()
    End Sub

    ''' <summary>
    ''' Same effect as Initialize: series, style lists, counters, visibility flags and the X axis
    ''' option are reset, while the title, footnote, labels, units, limits, log and automatic flags,
    ''' grid settings and Is2D keep their current values.
    ''' </summary>
    Public Sub clear()
        Call Initialize()
    End Sub

    ''' <summary>
    ''' Also used by the constructor, so a new object and a cleared one hold the same lists and
    ''' flags.
    ''' </summary>
    Public Sub Initialize()

        iSeries = 0
        intMaxPoints = 0
        blnShowLegend = True
        blnShowAxisX = True
        blnShowAxisY = True
        blnShowAxisZ = True

        ' Goes through the property setter, which writes theXAxisTypeOption directly.
        XAxisTypeOption = AXISTYPEOPTION.NONE

        ' Fresh lists replace the old ones, so a caller still holding a list from GetSeriesX or
        ' GetLineColor keeps the old contents and no longer sees this object's data.
        arrXs = New System.Collections.ArrayList
        arrYs = New System.Collections.ArrayList
        arrZs = New System.Collections.ArrayList
        arrColor = New System.Collections.ArrayList
        arrLineType = New System.Collections.ArrayList
        arrMarkerType = New System.Collections.ArrayList
        arrGalleryType = New System.Collections.ArrayList
        arrLineWidth = New System.Collections.ArrayList
        arrLegend = New System.Collections.ArrayList
        arrMarkerPointSize = New System.Collections.ArrayList
        arrSeriesLabel = New System.Collections.ArrayList
        arrSeriesLabelFillStyle = New System.Collections.ArrayList
        arrSeriesLabelFrameStyle = New System.Collections.ArrayList
        arrSeriesLabelLocation = New System.Collections.ArrayList

    End Sub

    ''' <summary>
    ''' Defaults to True from the field initializer; Initialize does not change it, so clear keeps
    ''' the current 2D or 3D choice.
    ''' </summary>
    Public Property Is2D() As Boolean
        Get
            Is2D = bln2D
        End Get
        Set(ByVal value As Boolean)
            bln2D = value
        End Set
    End Property

    Public Property FootNote() As String
        Get
            FootNote = strFootNote
        End Get
        Set(ByVal value As String)
            strFootNote = value
        End Set
    End Property

    ''' <summary>
    ''' Always appends to all three lists, even when arrZ is Nothing for a 2D graph, so index n
    ''' means the same series in X, Y and Z. For example, after two calls GetSeriesX.Count is 2 and
    ''' GetSeriesX(1) is the second X list. NumberOfSeries and MaxPoints stay unchanged; the caller
    ''' sets them.
    ''' </summary>
    Public Sub AddASeries(ByVal arrX As ArrayList, ByVal arrY As ArrayList, ByVal arrZ As ArrayList)
        arrXs.Add(arrX)
        arrYs.Add(arrY)
        arrZs.Add(arrZ)
    End Sub

    ''' <summary>
    ''' Returns the live list rather than a copy, so adding or removing through it changes this
    ''' object; it returns the same list as SeriesX.
    ''' </summary>
    Public ReadOnly Property GetSeriesX() As ArrayList
        Get
            GetSeriesX = arrXs
        End Get
    End Property

    Public ReadOnly Property GetSeriesY() As ArrayList
        Get
            GetSeriesY = arrYs
        End Get
    End Property

    Public ReadOnly Property GetSeriesZ() As ArrayList
        Get
            GetSeriesZ = arrZs
        End Get
    End Property

    ''' <summary>
    ''' The setter swaps in a whole list of per-series lists; to keep index alignment, set SeriesY
    ''' and SeriesZ to lists of the same length.
    ''' </summary>
    Public Property SeriesX() As ArrayList
        Get
            SeriesX = arrXs
        End Get
        Set(ByVal value As ArrayList)
            arrXs = value
        End Set
    End Property

    Public Property SeriesY() As ArrayList
        Get
            SeriesY = arrYs
        End Get
        Set(ByVal value As ArrayList)
            arrYs = value
        End Set
    End Property

    Public Property SeriesZ() As ArrayList
        Get
            SeriesZ = arrZs
        End Get
        Set(ByVal value As ArrayList)
            arrZs = value
        End Set
    End Property

    ''' <summary>
    ''' Entries are boxed Integers; read them back by index through GetMarkerPointSize.
    ''' </summary>
    Public Sub AddMarkerPointSize(ByVal iPointSize As Integer)
        arrMarkerPointSize.Add(iPointSize)
    End Sub

    Public ReadOnly Property GetMarkerPointSize() As ArrayList
        Get
            GetMarkerPointSize = arrMarkerPointSize
        End Get
    End Property

    ''' <summary>
    ''' Legends are stored as strings in the order added, matching series order only if added once
    ''' per series.
    ''' </summary>
    Public Sub AddLineLegend(ByVal sLegend As String)
        arrLegend.Add(sLegend)
    End Sub

    Public ReadOnly Property GetLineLegend() As ArrayList
        Get
            GetLineLegend = arrLegend
        End Get
    End Property

    Public Sub AddLineWidth(ByVal iWidth As Integer)
        arrLineWidth.Add(iWidth)
    End Sub

    Public ReadOnly Property GetLineWidth() As ArrayList
        Get
            GetLineWidth = arrLineWidth
        End Get
    End Property

    ''' <summary>
    ''' Marker, gallery and line-type codes are stored without range checks; only line-type codes
    ''' have a converter here (Convert_LineStyle).
    ''' </summary>
    Public Sub AddMarkerType(ByVal iMarker As Integer)
        arrMarkerType.Add(iMarker)
    End Sub

    Public ReadOnly Property GetMarkerType() As ArrayList
        Get
            GetMarkerType = arrMarkerType
        End Get
    End Property

    Public Sub AddGalleryType(ByVal iGallery As Integer)
        arrGalleryType.Add(iGallery)
    End Sub

    Public ReadOnly Property GetGalleryType() As ArrayList
        Get
            GetGalleryType = arrGalleryType
        End Get
    End Property

    Public Sub AddLineType(ByVal iType As Integer)
        arrLineType.Add(iType)
    End Sub

    Public ReadOnly Property GetLineType() As ArrayList
        Get
            GetLineType = arrLineType
        End Get
    End Property

    ''' <summary>
    ''' Codes are expected to be 0 to 20 for Convert_Color; no check happens here, so a bad code
    ''' only shows up when it is converted.
    ''' </summary>
    Public Sub AddLineColor(ByVal iColor As Integer)
        arrColor.Add(iColor)
    End Sub

    Public ReadOnly Property GetLineColor() As ArrayList
        Get
            GetLineColor = arrColor
        End Get
    End Property

    ''' <summary>
    ''' Series labels are stored as strings and returned live through GetSeriesLabel.
    ''' </summary>
    Public Sub AddSeriesLabel(ByVal strLabel As String)
        arrSeriesLabel.Add(strLabel)
    End Sub

    Public ReadOnly Property GetSeriesLabel() As ArrayList
        Get
            GetSeriesLabel = arrSeriesLabel
        End Get
    End Property


    ''' <summary>
    ''' A separate counter; it is not kept in step with GetSeriesX.Count, so whoever adds series
    ''' must set it.
    ''' </summary>
    Public Property NumberOfSeries() As Integer
        Get
            NumberOfSeries = iSeries
        End Get
        Set(ByVal value As Integer)
            iSeries = value
        End Set
    End Property

    ''' <summary>
    ''' Stored only; Initialize resets it to 0.
    ''' </summary>
    Public Property MaxPoints() As Integer
        Get
            MaxPoints = intMaxPoints
        End Get
        Set(ByVal value As Integer)
            intMaxPoints = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the same fields as LogX, LogY and LogZ, so whichever call runs last wins.
    ''' </summary>
    Public Sub SetAxisType(ByVal blnX As Boolean, ByVal blnY As Boolean, ByVal blnZ As Boolean)
        blnLogX = blnX
        blnLogY = blnY
        blnLogZ = blnZ
    End Sub

    Public Property LogX() As Boolean
        Get
            LogX = blnLogX
        End Get
        Set(ByVal value As Boolean)
            blnLogX = value
        End Set
    End Property

    Public Property LogY() As Boolean
        Get
            LogY = blnLogY
        End Get
        Set(ByVal value As Boolean)
            blnLogY = value
        End Set
    End Property

    Public Property LogZ() As Boolean
        Get
            LogZ = blnLogZ
        End Get
        Set(ByVal value As Boolean)
            blnLogZ = value
        End Set
    End Property

    Public Property ShowAxisX() As Boolean
        Get
            ShowAxisX = blnShowAxisX
        End Get
        Set(ByVal value As Boolean)
            blnShowAxisX = value
        End Set
    End Property

    Public Property ShowAxisY() As Boolean
        Get
            ShowAxisY = blnShowAxisY
        End Get
        Set(ByVal value As Boolean)
            blnShowAxisY = value
        End Set
    End Property

    Public Property ShowAxisZ() As Boolean
        Get
            ShowAxisZ = blnShowAxisZ
        End Get
        Set(ByVal value As Boolean)
            blnShowAxisZ = value
        End Set
    End Property

    ''' <summary>
    ''' The getter and setter use the nested enum; Initialize resets the value to NONE.
    ''' </summary>
    Public Property XAxisTypeOption() As SYMENIAGraphSource.AXISTYPEOPTION
        Get
            XAxisTypeOption = theXAxisTypeOption
        End Get
        Set(ByVal value As AXISTYPEOPTION)
            theXAxisTypeOption = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Title = strTitle
        End Get
        Set(ByVal value As String)
            strTitle = value
        End Set
    End Property

    Public Property ShowLegend() As Boolean
        Get
            ShowLegend = blnShowLegend
        End Get
        Set(ByVal value As Boolean)
            blnShowLegend = value
        End Set
    End Property

    ''' <summary>
    ''' Pen styles default to 0 and are stored as plain integers for the drawing code to interpret.
    ''' </summary>
    Public Property MajorGridPenStyle_X() As Integer
        Get
            MajorGridPenStyle_X = intXMajorGridPenStyle
        End Get
        Set(ByVal value As Integer)
            intXMajorGridPenStyle = value
        End Set
    End Property

    Public Property MajorGridPenStyle_Y() As Integer
        Get
            MajorGridPenStyle_Y = intYMajorGridPenStyle
        End Get
        Set(ByVal value As Integer)
            intYMajorGridPenStyle = value
        End Set
    End Property

    Public Property MajorGridPenStyle_Z() As Integer
        Get
            MajorGridPenStyle_Z = intZMajorGridPenStyle
        End Get
        Set(ByVal value As Integer)
            intZMajorGridPenStyle = value
        End Set
    End Property

    Public Property MinorGridPenStyle_X() As Integer
        Get
            MinorGridPenStyle_X = intXMinorGridPenStyle
        End Get
        Set(ByVal value As Integer)
            intXMinorGridPenStyle = value
        End Set
    End Property

    Public Property MinorGridPenStyle_Y() As Integer
        Get
            MinorGridPenStyle_Y = intYMinorGridPenStyle
        End Get
        Set(ByVal value As Integer)
            intYMinorGridPenStyle = value
        End Set
    End Property

    Public Property MinorGridPenStyle_Z() As Integer
        Get
            MinorGridPenStyle_Z = intZMinorGridPenStyle
        End Get
        Set(ByVal value As Integer)
            intZMinorGridPenStyle = value
        End Set
    End Property

    ''' <summary>
    ''' Label and units are kept in separate fields; SetLabelAndUnitsX and the other setters write
    ''' both at once.
    ''' </summary>
    Public Property LabelX() As String
        Get
            LabelX = strLabelX
        End Get
        Set(ByVal value As String)
            strLabelX = value
        End Set
    End Property

    Public Property LabelY() As String
        Get
            LabelY = strLabelY
        End Get
        Set(ByVal value As String)
            strLabelY = value
        End Set
    End Property

    Public Property LabelZ() As String
        Get
            LabelZ = strLabelZ
        End Get
        Set(ByVal value As String)
            strLabelZ = value
        End Set
    End Property

    Public Property UnitsX() As String
        Get
            UnitsX = strUnitsX
        End Get
        Set(ByVal value As String)
            strUnitsX = value
        End Set
    End Property

    Public Property UnitsY() As String
        Get
            UnitsY = strUnitsY
        End Get
        Set(ByVal value As String)
            strUnitsY = value
        End Set
    End Property

    Public Property UnitsZ() As String
        Get
            UnitsZ = strUnitsZ
        End Get
        Set(ByVal value As String)
            strUnitsZ = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0 and is not reset by clear.
    ''' </summary>
    Public Property SizeOfTitle() As Integer
        Get
            SizeOfTitle = intSizeTitle
        End Get
        Set(ByVal value As Integer)
            intSizeTitle = value
        End Set
    End Property

    Public Property SizeOfLabelX() As Integer
        Get
            SizeOfLabelX = intSizeLabelX
        End Get
        Set(ByVal value As Integer)
            intSizeLabelX = value
        End Set
    End Property

    Public Property SizeOfLabelY() As Integer
        Get
            SizeOfLabelY = intSizeLabelY
        End Get
        Set(ByVal value As Integer)
            intSizeLabelY = value
        End Set
    End Property

    Public Property SizeOfLabelZ() As Integer
        Get
            SizeOfLabelZ = intSizeLabelZ
        End Get

        Set(ByVal value As Integer)
            intSizeLabelZ = value
        End Set
    End Property

    Public Property LegendPosition() As Integer
        Get
            LegendPosition = intLegendPosition
        End Get
        Set(ByVal value As Integer)
            intLegendPosition = value
        End Set
    End Property

    ''' <summary>
    ''' Used together with the matching Max property; no check here keeps Min at or below Max.
    ''' </summary>
    Public Property MinX() As Single
        Get
            MinX = sngMinX
        End Get
        Set(ByVal value As Single)
            sngMinX = value
        End Set
    End Property

    Public Property MinY() As Single
        Get
            MinY = sngMinY
        End Get
        Set(ByVal value As Single)
            sngMinY = value
        End Set
    End Property

    Public Property MinZ() As Single
        Get
            MinZ = sngMinZ
        End Get
        Set(ByVal value As Single)
            sngMinZ = value
        End Set
    End Property

    Public Property MaxX() As Single
        Get
            MaxX = sngMaxX
        End Get
        Set(ByVal value As Single)
            sngMaxX = value
        End Set
    End Property

    Public Property MaxY() As Single
        Get
            MaxY = sngMaxY
        End Get
        Set(ByVal value As Single)
            sngMaxY = value
        End Set
    End Property

    Public Property MaxZ() As Single
        Get
            MaxZ = sngMaxZ
        End Get

        Set(ByVal value As Single)
            sngMaxZ = value
        End Set
    End Property

    ''' <summary>
    ''' Division counts take any integer, including 0 or negatives, without validation.
    ''' </summary>
    Public Property MajorDivX() As Integer
        Get
            MajorDivX = intMajorGridDivX
        End Get
        Set(ByVal value As Integer)
            intMajorGridDivX = value
        End Set
    End Property

    Public Property MajorDivY() As Integer
        Get
            MajorDivY = intMajorGridDivY
        End Get
        Set(ByVal value As Integer)
            intMajorGridDivY = value
        End Set
    End Property

    Public Property MajorDivZ() As Integer
        Get
            MajorDivZ = intMajorGridDivZ
        End Get
        Set(ByVal value As Integer)
            intMajorGridDivZ = value
        End Set
    End Property

    Public Property MinorDivX() As Integer
        Get
            MinorDivX = intMinorGridDivX
        End Get
        Set(ByVal value As Integer)
            intMinorGridDivX = value
        End Set
    End Property

    Public Property MinorDivY() As Integer
        Get
            MinorDivY = intMinorGridDivY
        End Get
        Set(ByVal value As Integer)
            intMinorGridDivY = value
        End Set
    End Property

    Public Property MinorDivZ() As Integer
        Get
            MinorDivZ = intMinorGridDivZ
        End Get
        Set(ByVal value As Integer)
            intMinorGridDivZ = value
        End Set
    End Property

    ''' <summary>
    ''' Independent of MinX and MaxX; both are stored and neither is changed when the other is set.
    ''' </summary>
    Public Property AutomaticX() As Boolean
        Get
            AutomaticX = blnAutomaticX
        End Get
        Set(ByVal value As Boolean)
            blnAutomaticX = value
        End Set
    End Property

    Public Property AutomaticY() As Boolean
        Get
            AutomaticY = blnAutomaticY
        End Get
        Set(ByVal value As Boolean)
            blnAutomaticY = value
        End Set
    End Property

    Public Property AutomaticZ() As Boolean
        Get
            AutomaticZ = blnAutomaticZ
        End Get
        Set(ByVal value As Boolean)
            blnAutomaticZ = value
        End Set
    End Property

    ''' <summary>
    ''' Writes through the properties; when units is omitted, any earlier UnitsX is overwritten with
    ''' an empty string rather than kept.
    ''' </summary>
    Public Sub SetLabelAndUnitsX(ByVal label As String, Optional ByVal units As String = "")
        LabelX = label
        UnitsX = units
    End Sub

    ''' <summary>
    ''' Same as SetLabelAndUnitsX, but for the Y axis fields.
    ''' </summary>
    Public Sub SetLabelAndUnitsY(ByVal label As String, Optional ByVal units As String = "")
        LabelY = label
        UnitsY = units
    End Sub

    ''' <summary>
    ''' Same as SetLabelAndUnitsX, but for the Z axis fields.
    ''' </summary>
    Public Sub SetLabelAndUnitsZ(ByVal label As String, Optional ByVal units As String = "")
        LabelZ = label
        UnitsZ = units
    End Sub

#Region "Conversion"

    ''' <summary>
    ''' Maps codes 0 to 4 to Solid, Dash, Dot, DashDot and DashDotDot. Any other value, negative or
    ''' above 4, falls back to Solid, so the method never throws. For example, 3 gives DashDot and 7
    ''' gives Solid.
    ''' </summary>
    Public Function Convert_LineStyle(ByVal i As Integer) As System.Drawing.Drawing2D.DashStyle

        Select Case i

            Case 0
                Return System.Drawing.Drawing2D.DashStyle.Solid '0
            Case 1
                Return System.Drawing.Drawing2D.DashStyle.Dash '1
            Case 2
                Return System.Drawing.Drawing2D.DashStyle.Dot '2
            Case 3
                Return System.Drawing.Drawing2D.DashStyle.DashDot '3
            Case 4
                Return System.Drawing.Drawing2D.DashStyle.DashDotDot '4
            ' The fallback matches code 0, so a bad code cannot be told apart from a deliberate
            ' solid line.
            Case Else
                Return System.Drawing.Drawing2D.DashStyle.Solid '0
        End Select

    End Function

    ''' <summary>
    ''' Fills the three ByRef arguments with 0 to 255 components for codes 0 to 20. For example, 11
    ''' gives (255, 0, 0) and 14 gives (0, 128, 255). The caller's variables are the only output, so
    ''' they must be declared before the call.
    ''' </summary>
    Public Sub Convert_Color(ByVal nColor As Integer, ByRef nRed As Integer, ByRef nGreen As Integer, ByRef nBlue As Integer)

        Select Case nColor

            ' Codes 0 to 7 use only the levels 0, 64 and 128, while later codes add 192 and 255.
            Case 0
                nRed = 0
                nGreen = 0
                nBlue = 0

            Case 1
                nRed = 0
                nGreen = 0
                nBlue = 128

            Case 2
                nRed = 0
                nGreen = 128
                nBlue = 0

            Case 3
                nRed = 64
                nGreen = 128
                nBlue = 128

            Case 4
                nRed = 128
                nGreen = 0
                nBlue = 0

            Case 5
                nRed = 128
                nGreen = 0
                nBlue = 128

            Case 6
                nRed = 128
                nGreen = 128
                nBlue = 0

            Case 7
                nRed = 128
                nGreen = 128
                nBlue = 128

            Case 8
                nRed = 0
                nGreen = 0
                nBlue = 255

            Case 9
                nRed = 0
                nGreen = 255
                nBlue = 0

            Case 10
                nRed = 128
                nGreen = 0
                nBlue = 255

            Case 11
                nRed = 255
                nGreen = 0
                nBlue = 0

            Case 12
                nRed = 255
                nGreen = 0
                nBlue = 255

            Case 13
                nRed = 255
                nGreen = 255
                nBlue = 0

            Case 14
                nRed = 0
                nGreen = 128
                nBlue = 255

            Case 15
                nRed = 128
                nGreen = 128
                nBlue = 255

            Case 16
                nRed = 0
                nGreen = 64
                nBlue = 0

            Case 17
                nRed = 255
                nGreen = 128
                nBlue = 128

            Case 18
                nRed = 255
                nGreen = 128
                nBlue = 0

            Case 19
                nRed = 128
                nGreen = 128
                nBlue = 192

            ' Code 20 is the highest code, and the only one that gives 255 on all three
            ' components.
            Case 20
                nRed = 255
                nGreen = 255
                nBlue = 255

            ' For an unknown code, no argument is assigned, so the caller keeps whatever values
            ' its variables held before the call. A modal error box is shown and waits for the
            ' user to press OK before returning.
            Case Else
                ' The title and text both come from GlobalSettings.Language.Translate, so the
                ' wording depends on the active language setting.
                MessageBox.Show(GlobalSettings.Language.Translate("WrongColorType", Nothing, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("Convert_Color", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Select

    End Sub

#End Region

End Class
End Namespace
