' Holds the display-filter settings for slip surfaces and the contour settings for
' factor-of-safety plots. FilterSlipSurfaceSettings decides slip by slip whether it is shown: the
' slip must match the method (unless ApplyToAll is set) and the iteration, and then filterOption
' picks a test on ValidFOS and FactorOfSafety. FoSContourSettings keeps an array of contour level
' values, reads its minimum and maximum from the ends of that array, stores it in XML as a single
' string and passes it on to the base class color map. Each class copies itself through
' MemberCopy, which DeepCopy or Clone calls on a newly constructed instance.
Imports System.Xml.Serialization
Imports SYMENIA.SVSCAD
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Extensions.CloneExtensions
Imports SYMENIA.CalroTec.Geometry

Namespace EvneRa.BackEnd


    ''' <summary>
    ''' Filter options that choose which 2D and 3D slip surfaces are drawn, with their line style
    ''' and FOS band colors.
    ''' </summary>
    <Serializable>
    Public Class FilterSlipSurfaceSettings
        Implements CloneExtensions.IDeepCopy
#Region "Constructors"
        Public Sub New()
            MyBase.New
        End Sub
#End Region

#Region "Fields"

        ''' <summary>
        ''' Show the slip surface
        ''' </summary>
        ''' <remarks></remarks>
        Public Show As Boolean = False

        ''' <summary>
        ''' FOS in a circle about the slip surface origin point
        ''' </summary>
        ''' <remarks></remarks>
        Public showFullCircle As Boolean = False

        ''' <summary>
        ''' Apply this filter to all methods
        ''' </summary>
        ''' <remarks></remarks>
        Public ApplyToAll As Boolean = False

        ''' <summary>
        ''' Option for how slip surfaces are filtered
        ''' </summary>
        ''' <remarks></remarks>
        Public filterOption As FILTER_SURFACE_OPTIONS = FILTER_SURFACE_OPTIONS.NUMBERS

        ''' <summary>
        ''' SOLROTOR Option: Filter By Slip, Filter By Slip Point
        ''' </summary>
        ''' <remarks></remarks>
        Public SolrotorFilterMode As SolrotorFilterModes = SolrotorFilterModes.PerSlipPoint

        ''' <summary>
        ''' [Default: Off]
        ''' Applies to the SOLROTOR Method. Filter the display of the planar shear and transverse compression results to the selected x, y slices..
        ''' </summary>
        Public SolrotorFilterSelectedPlanesOnly As Boolean = False

        ''' <summary>
        ''' Thresholds read by the pass-filter methods. LESS_THAN compares against lessThan. FROM_TO
        ''' treats sngFrom and sngTo as exclusive bounds, so with the defaults 1 and 2 a FOS of
        ''' exactly 1.0 or 2.0 fails.
        ''' </summary>
        Public lessThan As Single = 2
        Public sngFrom As Single = 1.0
        Public sngTo As Single = 2.0
        Public NumberOfSlipSurfaces As Integer = 10
        ''' <summary>
        ''' Written as element SI with integer items I, so saved files depend on these names staying
        ''' the same.
        ''' </summary>
        <XmlArray("SI")>
        <XmlArrayItem("I", GetType(Integer))>
        Public lstSlipSurfaceIndex As New HashSet(Of Integer)
        Public displayLimit As Integer = 3000

        ''' <summary>
        ''' Not written to XML, so after loading these keep the values set here: False and empty
        ''' sets.
        ''' </summary>
        <XmlIgnore()>
        Public FiltersFromExcel As Boolean = False

        <XmlIgnore()>
        Public slipsToShow As New HashSet(Of Slope_DEF.OneSlipSurface)
        <XmlIgnore()>
        Public slips3dToShow As New HashSet(Of Slope_DEF.OneSlipSurface_3D)

        Public CustomColor As Boolean = False

        ''' <summary>
        ''' Width 1, solid, black by default. MemberCopy builds a new stroke from the source one
        ''' instead of sharing it.
        ''' </summary>
        Public LineStroke As New CADDEF.LINE_STROKE(1, CADDEF.SYMENIA_LINE_STYLE.SOLID, Color.Black)

        ''' <summary>
        ''' Show bands based on colors & FOS values
        ''' </summary>
        ''' <remarks></remarks>
        Public ShowFOSBands As Boolean = False

        ''' <summary>
        ''' The number of FOS Bands. Each band is composed of an FOS range and the respective color
        ''' </summary>
        ''' <remarks></remarks>
        Public NumberFOSBands As Integer = 3

        ''' <summary>
        ''' These have no initializer and stay Nothing until assigned. MemberCopy gives the copy the
        ''' same list instances as the source, so a change to a list in one object shows in the
        ''' other.
        ''' </summary>
        Public FOSBands As List(Of Single)
        Public FOSBandColours As List(Of CADDEF.LINE_STROKE)


#End Region

#Region "Methods"
        ''' <summary>
        ''' Throws if obj is not a FilterSlipSurfaceSettings, and fails on the first field read if
        ''' obj is Nothing.
        ''' </summary>
        Public Sub MemberCopy(obj As Object)
            If Me Is obj Then Return

            Dim source As FilterSlipSurfaceSettings = DirectCast(obj, FilterSlipSurfaceSettings)

            Show = source.Show
            showFullCircle = source.showFullCircle
            ApplyToAll = source.ApplyToAll
            filterOption = source.filterOption
            lessThan = source.lessThan
            sngFrom = source.sngFrom
            sngTo = source.sngTo
            NumberOfSlipSurfaces = source.NumberOfSlipSurfaces
            ' The three sets are set to Nothing first and only rebuilt further down when the
            ' source has them, so a Nothing set in the source stays Nothing here instead of
            ' keeping old contents.
            lstSlipSurfaceIndex = Nothing
            displayLimit = source.displayLimit
            slipsToShow = Nothing
            slips3dToShow = Nothing
            FiltersFromExcel = source.FiltersFromExcel
            SolrotorFilterMode = source.SolrotorFilterMode
            SolrotorFilterSelectedPlanesOnly = source.SolrotorFilterSelectedPlanesOnly

            CustomColor = source.CustomColor
            LineStroke = New CADDEF.LINE_STROKE(source.LineStroke)
            ShowFOSBands = source.ShowFOSBands
            NumberFOSBands = source.NumberFOSBands
            FOSBandColours = source.FOSBandColours
            FOSBands = source.FOSBands
            ' The copy gets a new set, but it holds the same slip objects as the source set.
            If source.slipsToShow IsNot Nothing Then
                slipsToShow = New HashSet(Of Slope_DEF.OneSlipSurface)
                For Each slc In source.slipsToShow
                    slipsToShow.Add(slc)
                Next
            End If
            If source.slips3dToShow IsNot Nothing Then
                slips3dToShow = New HashSet(Of Slope_DEF.OneSlipSurface_3D)
                For Each slc In source.slips3dToShow
                    slips3dToShow.Add(slc)
                Next
            End If
            If source.lstSlipSurfaceIndex IsNot Nothing Then
                lstSlipSurfaceIndex = New HashSet(Of Integer)
                For Each si In source.lstSlipSurfaceIndex
                    lstSlipSurfaceIndex.Add(si)
                Next
            End If

        End Sub

        ''' <summary>
        ''' A slip passes only when ApplyToAll is set or its MethodIndex matches, and its
        ''' IterationIndex also matches. Example with FROM_TO and bounds 1 and 2: a valid FOS of 1.5
        ''' returns True, and 2.0 returns False. NUMBERS gives the same answer as ALL here. Any
        ''' filterOption value not listed falls through to False.
        ''' </summary>
        Public Function SlipPassesFilter(slip As Slope_DEF.OneSlipSurface, methodIndex As Constant.METHOD_INDEX, iterationIndex As Integer) As Boolean
            If slip Is Nothing Then Return False
            With slip
                ' check if slip meets basic criteria
                If (ApplyToAll OrElse .MethodIndex = methodIndex) Then
                    If .IterationIndex = iterationIndex Then
                        Select Case filterOption
                            Case FILTER_SURFACE_OPTIONS.ALL
                                Return .ValidFOS
                            Case FILTER_SURFACE_OPTIONS.LESS_THAN
                                Return .ValidFOS AndAlso .FactorOfSafety < lessThan
                            Case FILTER_SURFACE_OPTIONS.FROM_TO
                                Return .ValidFOS AndAlso (.FactorOfSafety > sngFrom) AndAlso (.FactorOfSafety < sngTo)
                            Case FILTER_SURFACE_OPTIONS.NUMBERS
                                Return .ValidFOS
                            Case FILTER_SURFACE_OPTIONS.NON_CONVERGE
                                Return Not .ValidFOS
                            Case FILTER_SURFACE_OPTIONS.ALL_INCLUDING_NON_CONVERGED
                                Return True
                        End Select
                    End If
                End If
            End With
            Return False
        End Function

        ''' <summary>
        ''' Applies the same rules as SlipPassesFilter to 3D slips, so the two methods must be
        ''' changed together to keep 2D and 3D filtering the same.
        ''' </summary>
        Public Function Slip3dPassesFilter(slip As Slope_DEF.OneSlipSurface_3D, methodIndex As Constant.METHOD_INDEX, iterationIndex As Integer) As Boolean
            If slip Is Nothing Then Return False
            With slip
                ' check if slip meets basic criteria
                If (ApplyToAll OrElse .MethodIndex = methodIndex) Then
                    If .IterationIndex = iterationIndex Then
                        Select Case filterOption
                            Case FILTER_SURFACE_OPTIONS.ALL
                                Return .ValidFOS
                            Case FILTER_SURFACE_OPTIONS.LESS_THAN
                                Return .ValidFOS AndAlso .FactorOfSafety < lessThan
                            Case FILTER_SURFACE_OPTIONS.FROM_TO
                                Return .ValidFOS AndAlso (.FactorOfSafety > sngFrom) AndAlso (.FactorOfSafety < sngTo)
                            Case FILTER_SURFACE_OPTIONS.NUMBERS
                                Return .ValidFOS
                            Case FILTER_SURFACE_OPTIONS.NON_CONVERGE
                                Return Not .ValidFOS
                            Case FILTER_SURFACE_OPTIONS.ALL_INCLUDING_NON_CONVERGED
                                Return True
                        End Select
                    End If
                End If
            End With
            Return False
        End Function
#End Region

        ''' <summary>
        ''' Returns an independent settings object built by running MemberCopy on a new instance,
        ''' with the sharing limits of MemberCopy.
        ''' </summary>
        Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
            Dim c As New FilterSlipSurfaceSettings
            c.MemberCopy(Me)
            Return c
        End Function
    End Class

    ''' <summary>
    ''' Contour settings for factor-of-safety results. It keeps its own level array and mirrors the
    ''' levels and digit count into the base class color map.
    ''' </summary>
    <Serializable>
    Public Class FoSContourSettings
        Inherits SYMENIABaseClass.SYMENIAContourSettings

#Region "Constructors"
        ''' <summary>
        ''' Field initializers have already run after MyBase.New, so _numLevels is 25 here and the
        ''' defaults become 25 evenly spaced levels from 0 to 6, which are 0.25 apart.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.UpdateContourValues(0, 6.0)
            Me.RainbowShow = False
            IsFOSContour = False

        End Sub
#End Region

#Region "Fields"
        Public Const DefaultFoSContours As Integer = 24
        Public Const MinSaneFoS As Single = 0
        Public Const MaxSaneFoS As Single = 6.0


        ''' <summary>
        ''' Show the contour
        ''' </summary>
        ''' <remarks></remarks>
        Public Show As Boolean = True

        ''' <summary>
        ''' Set in reverse (minimum at the largest Double, maximum at the most negative), so until
        ''' real data is stored the minimum is above the maximum.
        ''' </summary>
        Private _dataMinValue As Double = Double.MaxValue
        Private _dataMaxValue As Double = Double.MinValue
        Private _levelValues() As Double
        ''' <summary>
        ''' _numLevels sets the level count for UpdateContourValues. _digits is -1 until the
        ''' ContourLevels setter or a caller sets Digits.
        ''' </summary>
        Private _numLevels As Integer = 25
        Private _digits As Integer = -1
        Public blnMaxValueSet As Boolean = False

        'Contour lines
        Public FOSBands As List(Of Single)
        Public FOSBandColours As List(Of CADDEF.LINE_STROKE)
        <XmlIgnore>
        Public calculatedLines As New ContourLinesd
        <XmlIgnore>
        Public calculatedFill As New ContourFilld
#End Region

#Region "Methods"
        ''' <summary>
        ''' Builds a new instance and copies this one into it through MemberCopy.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Dim newSetting As New FoSContourSettings
            newSetting.MemberCopy(Me)
            Return newSetting
        End Function

        ''' <summary>
        ''' Gives MakeNiceContourSettings the stored data range and a fixed count of 25, together
        ''' with the level array and digit fields. If no data range was ever set, the reversed
        ''' extremes are what it receives.
        ''' </summary>
        Public Sub SetDefaults()
            MakeNiceContourSettings(Me._dataMinValue, Me._dataMaxValue, 25, Me._levelValues, Me._digits)
        End Sub

        Public Overrides Sub MemberCopy(obj As Object)
            If Me Is obj Then Return

            ' Copies the base class state first and then this class's fields. The source must have
            ' a level array, because its Length is read without a check. Levels are copied into a
            ' new array, but the FOS band lists are shared.
            MyBase.MemberCopy(obj)
            Dim source As FoSContourSettings = DirectCast(obj, FoSContourSettings)

            Show = source.Show
            ReDim Me._levelValues(source._levelValues.Length - 1)
            For i = 0 To source._levelValues.Length - 1
                Me._levelValues(i) = source._levelValues(i)
            Next
            Me._dataMinValue = source._dataMinValue
            Me._dataMaxValue = source._dataMaxValue
            Me._numLevels = source._numLevels
            Me._digits = source._digits
            blnMaxValueSet = source.blnMaxValueSet

            Me.FOSBandColours = source.FOSBandColours
            Me.FOSBands = source.FOSBands
        End Sub
#End Region

        ''' <summary>
        ''' The getter turns the whole level array into one string. The setter parses it back. If
        ''' exactly two values arrive while _numLevels is above 2, they are taken as minimum and
        ''' maximum and spread out again, so a 0 and 6 pair becomes 25 levels 0.25 apart. The color
        ''' map then gets the expanded array.
        ''' </summary>
        <XmlElement("MinMaxValues")>
        Public Property XMLMinMaxValues As String
            Get
                Return SVCommon.Utilities.Conversion.Array1DToString(Me._levelValues, -1)
            End Get
            Set(value As String)
                Me._levelValues = SVCommon.Utilities.Conversion.StringToArray1D_Double(value)
                If Not Me._levelValues Is Nothing Then
                    If Me._levelValues.Length = 2 AndAlso Me._numLevels > 2 Then
                        Me.UpdateContourValues(Me._levelValues(0), Me._levelValues(1))
                    End If
                    Me.SetColorMapContourLevels(Me._levelValues)
                End If
            End Set
        End Property

        ''' <summary>
        ''' These read the first and last entries, so they assume the levels are in ascending order,
        ''' and they throw on an empty array.
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property maxValue As Double
            Get
                Return Me._levelValues(Me._levelValues.Length - 1)
            End Get
        End Property

        <XmlIgnore>
        Public ReadOnly Property minValue As Double
            Get
                Return Me._levelValues(0)
            End Get
        End Property

        ''' <summary>
        ''' The setter stores the given array itself, not a copy. With two or more values it runs
        ''' loose_label on the first value, the last value and the count, and sets Digits to the
        ''' returned decimal places plus one, which also updates the color map. Then it hands the
        ''' array to the base class.
        ''' </summary>
        <XmlIgnore>
        Public Overrides Property ContourLevels() As Double()
            Get
                Return Me._levelValues
            End Get
            Set(value As Double())
                Me._levelValues = value
                Dim foSMin, foSMax, foSInterval As Double
                Dim dp As Integer
                If value.Length > 1 Then
                    SYMENIAUtilities.Algorithms.loose_label(value(0), value(value.Length - 1), value.Length, foSMin, foSMax, foSInterval, dp, False)
                    Me.Digits = dp + 1
                End If
                MyBase.ContourLevels = value
            End Set
        End Property

        ''' <summary>
        ''' Rounds each level to 6 significant digits, so a stored 0.30000000000000004 is returned
        ''' as 0.3.
        ''' </summary>
        Public Function GetContourLevelsAsList() As List(Of Double)
            Dim levelCount As Integer = Me._levelValues.GetLength(0)
            Dim contourLevels As New List(Of Double)
            For cIndex = 0 To levelCount - 1 Step 1
                contourLevels.Add(SVCommon.Algorithms.Miscellaneous.RoundSignificantDigits(_levelValues(cIndex), 6))
            Next
            Return contourLevels
        End Function

        <XmlIgnore>
        Public Property DataMaxValue As Double
            Get
                Return Me._dataMaxValue
            End Get
            Set(value As Double)
                Me._dataMaxValue = value
            End Set
        End Property

        <XmlIgnore>
        Public Property DataMinValue As Double
            Get
                Return Me._dataMinValue
            End Get
            Set(value As Double)
                Me._dataMinValue = value
            End Set
        End Property

        ''' <summary>
        ''' Finds the contour number for FOS 1.0 from evenly spaced levels. Example with levels 0 to
        ''' 6 and 25 levels: interval = 0.25, contValue = CInt(1/0.25)+1 = 5, and 0+5*0.25 = 1.25
        ''' &lt;= 6, so the override is set to 5. A negative result or a result past the top level
        ''' turns the override off. An interval below 0.00001 leaves the current override values
        ''' unchanged.
        ''' </summary>
        Public Sub SetFoSContourLine()
            If Me._levelValues.Length <= 1 OrElse (Me._levelValues(Me._levelValues.Length - 1) - Me._levelValues(0)) = 0 Then
                Me.OverrideContourLineColor = False
                Me.OverrideContourNumber = 0
            Else
                Dim interval As Double = (Me._levelValues(Me._levelValues.Length - 1) - Me._levelValues(0)) / (Me._levelValues.Length - 1)
                If Not (interval < 0.00001) Then
                    Dim contValue As Integer = CInt((1 - Me._levelValues(0)) / interval) + 1
                    If contValue >= 0 AndAlso Me._levelValues(0) + contValue * interval <= Me._levelValues(Me._levelValues.Length - 1) Then
                        Me.OverrideContourLineColor = True
                        Me.OverrideContourNumber = contValue
                    Else
                        Me.OverrideContourLineColor = False
                        Me.OverrideContourNumber = 0
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The setter also writes the value to the color map, so the two digit counts stay the
        ''' same.
        ''' </summary>
        Public Property Digits As Integer
            Get
                Return Me._digits
            End Get
            Set(value As Integer)
                Me._digits = value
                Me.GetColorMap().Digits = value
            End Set
        End Property

        ''' <summary>
        ''' Replaces the level array with _numLevels values spaced evenly from min to max, with the
        ''' ends included. It needs at least two levels for the spacing division to make sense.
        ''' Example: 0 to 6 with 25 levels gives 0, 0.25, … 6.
        ''' </summary>
        Private Sub UpdateContourValues(min As Double, max As Double)
            Me._levelValues = New Double(Me._numLevels - 1) {}
            For levelIndex As Integer = 0 To Me._numLevels - 1
                Me._levelValues(levelIndex) = min + levelIndex * (max - min) / (Me._numLevels - 1)
            Next
        End Sub
    End Class

End Namespace
