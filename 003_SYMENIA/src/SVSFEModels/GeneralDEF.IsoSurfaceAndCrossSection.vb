' Declares the GeneralDEF option enumerations and two serializable settings classes.
' InitialConditionIsoSurfaceSettings keeps per-variable contour ranges, level counts, digit counts
' and three iso values, all indexed by the selected variable. Initialize sizes those arrays from
' the variable names, takes default ranges from set head grid values, and derives the contour
' range and iso values from them. Selecting a variable or changing a range pushes evenly spaced
' levels into the inherited color map. OneCrossSection holds a coordinate and surface polylines;
' for XML it flattens them into a point string and a count string, and rebuilds the polylines once
' both have been read back.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SYMENIABaseClass.SYMENIAContourSettings

Namespace SVSFEModels

Partial Public Class GeneralDEF

    ''' <summary>
    ''' cutDirection values of a 3D-to-2D cut as Geometry.FullSurfaceLinesAndRotation reads them: 0 a section at constant X,
    ''' 1 at constant plan Z, 2 the sloped section y = a*x + b (the Y branch of the EvneRa 3D cut).
    ''' </summary>
    Public Enum AXIS_DIRECTION_INDEX
        X = 0
        Z = 1
        Y = 2
    End Enum

    ''' <summary>boundMark of a mesh node; 0 is an interior node.</summary>
    Public Enum STRONGWEAK_BOUNDARY
        STRONG_BOUNDARY_TOP = 1
    End Enum

    <Serializable()>
    Public Enum SURFACE_MAX_MIN_OPTION
        NONE
        SURFACE
        SURFACE_AND_SEPARATION
        CONSTANT_OR_EXPRESSION
    End Enum

    <Serializable()>
    Public Enum UNIT_CONTAINS
        NONE
        NOTIME
        TIME
        LENGTH
    End Enum

    <Serializable()>
    Public Enum UNIT_TYPE
        ''' <summary>
        ''' No member is 0, so an uninitialised UNIT_TYPE field holds a value that matches neither
        ''' METRIC nor IMPERIAL.
        ''' </summary>
        METRIC = 1
        IMPERIAL = 2
    End Enum

    <Serializable()>
    Public Enum VERIFICATION_OPTIONS
        NONE
        FINAL_OBSERVED_VALUE
        OBSERVED_VALUE_DATA
    End Enum

    <Serializable()>
    Public Enum VIEW_MODE
        YZ_2D
        XZ_2D
        XY_2D
        XYZ
        SD_2D
    End Enum

    <Serializable()>
    Public Enum Z_SETNULLS
        NONE
        CONSTANT
        LINEAR_INTERPOLATION
    End Enum

    <Serializable()>
    Public Enum TIME_OPTIONS
        NONE
        START_INCREMENT_END_TIMES  '08/2/07
        CYCLE
        ONE_TIME
        MODEL_STARTANDEND_TIMES
        MODEL_START
        MODEL_END
    End Enum

    <Serializable()>
    Public Enum SYSTEM_TYPE
        ''' <summary>
        ''' NULL is -1 so it cannot collide with the dimension types, which are numbered from 0.
        ''' </summary>
        NULL = - 1
        ONE_DIMENSION_V = 0
        TWO_DIMMENSION = 1
        PLAN_2D = 2
        AXISMMETRIC = 3
        THREE_DIMMENSION = 4
        ONE_DIMENSION_H = 5
    End Enum

    <Serializable()>
    Public Enum SURFACE_DEFINITION_OPTIONS
        ''' <summary>
        ''' Members without a value continue from DATA, so RELATIVE_EXPRESSION is 2, MIXED 3,
        ''' CONSTANT 4 and RELATIVE 5; 6 has no name and MESH is 7.
        ''' </summary>
        DATA =1
        RELATIVE_EXPRESSION
        MIXED
        CONSTANT
        RELATIVE
        MESH = 7
    End Enum

    <Serializable()>
    Public Enum SelectionMode
        EntireObject = 0
        Points = 1
        LineSegments = 2
        ObjectCells = 3
        ''' <summary>
        ''' Equals the number of real modes listed before it (four, numbered 0 to 3), so it can be
        ''' used as a count or loop bound rather than as a mode.
        ''' </summary>
        NumSelectionModes = 4
    End Enum

    <Serializable()>
    Public Enum T_FORMULATION
        H_Based_Conventional = 1
        Mixed_Mass_Conservative = 2
        H_Based_Comprehensive = 3
        H_Based_Comprehensive_TemporalSmoothing = 4
        H_Based_Comprehensive_TemporalSpatialSmoothing = 5
    End Enum

    <Serializable()>
    Public Enum TimeUnits
        Seconds = 0
        Minutes = 1
        Hours = 2
        Days = 3
    End Enum

End Class

    <Serializable()>
    Public Class InitialConditionIsoSurfaceSettings
        Inherits SYMENIA.SYMENIABaseClass.SYMENIAContourSettings
        ''' <summary>
        ''' One name per variable; its upper bound sets the size of every per-variable array built
        ''' in Initialize and the lazy property getters.
        ''' </summary>
        <XmlArray("Variable_Names")> <XmlArrayItem("VN")>
        Public VariableNames As String()

        Private _showIsoSurface As Boolean = False

        ''' <summary>
        ''' Set to True by Initialize only when at least one set grid value changed that variable's
        ''' default range.
        ''' </summary>
        Private _hasDataToShow As Boolean()
        ''' <summary>
        ''' Row per variable; column 0 is the maximum and column 1 the minimum, the same layout as
        ''' _contourMaxMin.
        ''' </summary>
        Private _defaultMaxMin As Double(,)

        ''' <summary>
        ''' The contour range actually drawn, column 0 maximum and column 1 minimum; SetRange and
        ''' the level helper read and write it in that order.
        ''' </summary>
        Private _contourMaxMin As Double(,)
        Private _contourNumLevels As Integer()
        ''' <summary>
        ''' Index of the selected variable; -1 means none is selected, and the per-variable
        ''' properties index the arrays with it, so they need a valid selection first.
        ''' </summary>
        Private _theVariable As Integer = - 1
        ''' <summary>
        ''' Three iso-surface values per variable; Initialize places them at one, two and three
        ''' quarters of the default range.
        ''' </summary>
        Private _theValues As Double(,)
        Private _contourDigits As Integer()

        Private _intDrawAt As Integer = 3
        Private _blnShowLegend As Boolean = True
        Private _showTranslucency As Boolean = False
        Private _alphaValue As Double = 0.2

        ''' <summary>
        ''' Upper bound of VariableNames, not its length; it is kept public so it is serialized and
        ''' copied along with the arrays.
        ''' </summary>
        Public XMLn As Integer

        ''' <summary>
        ''' Must run before the per-variable properties are used, since it sizes every per-variable
        ''' array from theVariableNames; that argument must not be Nothing, as UBound is taken on
        ''' it.
        ''' </summary>
        Public Sub Initialize(ByVal theVariableNames As String(), _
                              ByVal initialConditionSettings As SYMENIAInitialConditions, _
                              ByVal theSolver As GlobalSettings.SOLVER, _
                              ByVal blnTransient As Boolean, ByVal blnConsolidation As Boolean, ByVal blnSatLSC As Boolean)

            VariableNames = theVariableNames
            ' An empty name array gives -1 here, so the arrays get zero length and none of the
            ' loops below run.
            XMLn = UBound(VariableNames)

            ReDim _hasDataToShow(XMLn)
            ReDim _defaultMaxMin(XMLn, 1)
            ReDim _contourMaxMin(XMLn, 1)
            ReDim _contourNumLevels(XMLn)
            ReDim _contourDigits(XMLn)
            ReDim _theValues(XMLn, 2)

            ' The contour range starts inverted at the extreme Single limits, so the comparisons
            ' further down always replace it with the default range.
            For ll = 0 To XMLn
                _hasDataToShow(ll) = False
                _contourMaxMin(ll, 0) = - 3.4028234663852886E+38
                _contourMaxMin(ll, 1) = 3.4028234663852886E+38
                _contourNumLevels(ll) = 10
                _contourDigits(ll) = - 1
            Next

            Dim fieldName As String
            Dim variableRange As Double

            For i = 0 To XMLn
                'need to set max min here
                fieldName = VariableNames(i)
                ' Only the variable named exactly h0 (case-sensitive) looks at initial-condition
                ' data; every other variable gets the fixed 0 to 1 default.
                If fieldName = "h0" Then
                    _defaultMaxMin(i, 0) = 1
                    _defaultMaxMin(i, 1) = 0
                    ' Asks the initial conditions for the head entry matching the solver and run
                    ' flags; the -1 and NONE arguments are passed through unchanged.
                    Dim variableIC = initialConditionSettings(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, _
                                                              theSolver, _
                                                              blnTransient, blnConsolidation, blnSatLSC, _
                                                              - 1, - 1, SYMENIAInitialConditions.IC_VARIABLE.NONE, _
                                                              SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE, False)
                    ' Only grid-type initial conditions supply point values to scan; for any other
                    ' type the placeholder range of 1 and 0 set above stays.
                    If variableIC.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.GRID OrElse _
                       variableIC.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.ACUMESH_DAT_FILE_1D Then
                        If initialConditionSettings.VariableGridList IsNot Nothing Then
                            Dim tempVariableGrid = initialConditionSettings.Get_VariableGrid(variableIC.VGKey)
                            ' The range is reset to inverted extremes so the first set value
                            ' becomes both maximum and minimum; if no value is set, the extremes
                            ' remain and _hasDataToShow stays False.
                            _defaultMaxMin(i, 0) = - 3.4028234663852886E+38
                            _defaultMaxMin(i, 1) = 3.4028234663852886E+38
                            If tempVariableGrid.dataValueList IsNot Nothing Then
                                For Each dataValue As SYMENIAInitialConditions.DATA_VALUE In tempVariableGrid.dataValueList
                                    ' Only entries whose IsSet flag equals 1 count toward the
                                    ' range; unset grid points are skipped.
                                    If dataValue.IsSet = 1 Then
                                        If dataValue.Value > _defaultMaxMin(i, 0) Then
                                            _defaultMaxMin(i, 0) = dataValue.Value
                                            _hasDataToShow(i) = True
                                        End If
                                        If dataValue.Value < _defaultMaxMin(i, 1) Then
                                            _defaultMaxMin(i, 1) = dataValue.Value
                                            _hasDataToShow(i) = True
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                Else
                    _defaultMaxMin(i, 0) = 1
                    _defaultMaxMin(i, 1) = 0
                End If

                ' The comparison ignores case, so a variable named c or C has a negative default
                ' minimum raised to 0.
                If VariableNames(i).ToLower = "c" Then
                    If _defaultMaxMin(i, 1) < 0 Then
                        _defaultMaxMin(i, 1) = 0
                    End If
                End If

                ' Splits the default range into quarters; for example, set head values 2, 5 and 10
                ' give max 10 and min 2, a quarter of 2, and iso values 4, 6 and 8, while the
                ' plain default 0 to 1 gives 0.25, 0.5 and 0.75.
                variableRange = (_defaultMaxMin(i, 0) - _defaultMaxMin(i, 1)) / 4
                _theValues(i, 0) = _defaultMaxMin(i, 1) + 1 * variableRange
                _theValues(i, 1) = _defaultMaxMin(i, 1) + 2 * variableRange
                _theValues(i, 2) = _defaultMaxMin(i, 1) + 3 * variableRange

                Dim value As Double

                ' Because the contour range starts inverted, these two checks copy the default
                ' maximum and minimum into it.
                value = _defaultMaxMin(i, 0)
                If value > _contourMaxMin(i, 0) Then
                    _contourMaxMin(i, 0) = value
                End If
                value = _defaultMaxMin(i, 1)
                If value < _contourMaxMin(i, 1) Then
                    _contourMaxMin(i, 1) = value
                End If
            Next i

            For i = 0 To XMLn
                ' Each variable's current minimum, maximum and level count are passed both as
                ' inputs and as the receiving arguments, together with its digits slot.
                MakeNiceContourSettings(_contourMaxMin(i, 1), _contourMaxMin(i, 0), _contourNumLevels(i), _contourMaxMin(i, 1), _contourMaxMin(i, 0), _contourNumLevels(i), _contourDigits(i))
            Next
            ' _theVariable is still -1 on a new object, so the color map is only refreshed here if
            ' a variable was selected before Initialize ran.
            If _theVariable >= 0 AndAlso _theVariable <= UBound(_contourMaxMin) Then
                TemporarySetColorMapContourLevelsHelper(_theVariable)
                Me.GetColorMap.Digits = _contourDigits(_theVariable)
            End If
        End Sub

        ''' <summary>
        ''' Builds a fresh instance and fills it through MemberCopy, so the clone gets its own
        ''' copies of the arrays that MemberCopy handles.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Dim clonedICIso As InitialConditionIsoSurfaceSettings
            clonedICIso = New InitialConditionIsoSurfaceSettings
            clonedICIso.MemberCopy(Me)
            Return clonedICIso
        End Function

        ''' <summary>
        ''' Runs the base copy first and then rebuilds each array element by element, so later
        ''' changes to the source arrays do not reach this object; a source array that is Nothing
        ''' leaves Nothing here.
        ''' </summary>
        Public Overrides Sub MemberCopy(ByVal obj As Object)
            If (Not Object.ReferenceEquals(Me, obj)) Then
                MyBase.MemberCopy(obj)
                Dim copiedICIso As InitialConditionIsoSurfaceSettings
                copiedICIso = CType(obj, InitialConditionIsoSurfaceSettings)
                ' Cleared before copying so a source with no names leaves Nothing rather than the
                ' old names.
                VariableNames = Nothing
                If copiedICIso.VariableNames IsNot Nothing Then      '6660
                    ReDim VariableNames(copiedICIso.VariableNames.Length - 1)
                    For i As Integer = 0 To copiedICIso.VariableNames.Length - 1
                        VariableNames(i) = copiedICIso.VariableNames(i)
                    Next
                End If
                Me._showIsoSurface = copiedICIso._showIsoSurface

                _defaultMaxMin = Nothing
                If copiedICIso._defaultMaxMin IsNot Nothing Then      '6660
                    ReDim _defaultMaxMin(copiedICIso._defaultMaxMin.GetLength(0) - 1, copiedICIso._defaultMaxMin.GetLength(1) - 1)
                    For i As Integer = 0 To copiedICIso._defaultMaxMin.GetLength(0) - 1
                        For j As Integer = 0 To copiedICIso._defaultMaxMin.GetLength(1) - 1
                            _defaultMaxMin(i, j) = copiedICIso._defaultMaxMin(i, j)
                        Next
                    Next
                End If

                _contourMaxMin = Nothing
                If copiedICIso._contourMaxMin IsNot Nothing Then      '6660
                    ReDim _contourMaxMin(copiedICIso._contourMaxMin.GetLength(0) - 1, copiedICIso._contourMaxMin.GetLength(1) - 1)
                    For i As Integer = 0 To copiedICIso._contourMaxMin.GetLength(0) - 1
                        For j As Integer = 0 To copiedICIso._contourMaxMin.GetLength(1) - 1
                            _contourMaxMin(i, j) = copiedICIso._contourMaxMin(i, j)
                        Next
                    Next
                End If
                _contourNumLevels = Nothing
                If copiedICIso._contourNumLevels IsNot Nothing Then      '6660
                    ReDim _contourNumLevels(copiedICIso._contourNumLevels.Length - 1)
                    For i As Integer = 0 To copiedICIso._contourNumLevels.Length - 1
                        _contourNumLevels(i) = copiedICIso._contourNumLevels(i)
                    Next
                End If
                _contourDigits = Nothing
                If copiedICIso._contourDigits IsNot Nothing Then      '6660
                    ReDim _contourDigits(copiedICIso._contourDigits.Length - 1)
                    For i As Integer = 0 To copiedICIso._contourDigits.Length - 1
                        _contourDigits(i) = copiedICIso._contourDigits(i)
                    Next
                End If
                Me._theVariable = copiedICIso._theVariable

                _theValues = Nothing
                If copiedICIso._theValues IsNot Nothing Then      '6660
                    ReDim _theValues(copiedICIso._theValues.GetLength(0) - 1, copiedICIso._theValues.GetLength(1) - 1)
                    For i As Integer = 0 To copiedICIso._theValues.GetLength(0) - 1
                        For j As Integer = 0 To copiedICIso._theValues.GetLength(1) - 1
                            _theValues(i, j) = copiedICIso._theValues(i, j)
                        Next
                    Next
                End If

                _intDrawAt = copiedICIso._intDrawAt
                _blnShowLegend = copiedICIso._blnShowLegend
                _showTranslucency = copiedICIso._showTranslucency
                _alphaValue = copiedICIso._alphaValue
                ' Copied directly instead of recomputed, so it stays consistent with the source's
                ' arrays even when those were read from XML.
                XMLn = copiedICIso.XMLn

            End If
        End Sub
        ''' <summary>
        ''' Indexes with the selected variable, so calling this while _theVariable is -1 or past the
        ''' end throws.
        ''' </summary>
        Public Function GetContourVariableName() As String
            Return VariableNames(_theVariable)
        End Function
        ''' <summary>
        ''' Returns a two-element array, index 0 the default maximum and index 1 the default
        ''' minimum, for the selected variable; the start values are the Double limits, so the
        ''' stored pair is what normally comes back.
        ''' </summary>
        Public ReadOnly Property GetDefaultMaxMin As Double()
            Get
                Dim defaultsReturn(1) As Double
                defaultsReturn(0) = Double.MinValue
                defaultsReturn(1) = Double.MaxValue
                If defaultsReturn(0) < _defaultMaxMin(_theVariable, 0) Then
                    defaultsReturn(0) = _defaultMaxMin(_theVariable, 0)
                End If
                If defaultsReturn(1) > _defaultMaxMin(_theVariable, 1) Then
                    defaultsReturn(1) = _defaultMaxMin(_theVariable, 1)
                End If
                Return defaultsReturn
            End Get
        End Property
        ''' <summary>
        ''' Reads the current contour maximum (column 0) of the selected variable, which can differ
        ''' from the default maximum after SetRange or XML loading.
        ''' </summary>
        Public ReadOnly Property MaxValue As Double
            Get
                Return _contourMaxMin(_theVariable, 0)
            End Get
        End Property
        Public ReadOnly Property MinValue As Double
            Get
                Return _contourMaxMin(_theVariable, 1)
            End Get
        End Property
        ''' <summary>
        ''' The arguments come as minimum then maximum but are stored maximum first, matching the
        ''' column layout; the color map levels are then rebuilt over the new range.
        ''' </summary>
        Public Sub SetRange(ByVal minimum As Double, ByVal maximum As Double)
            _contourMaxMin(_theVariable, 0) = maximum
            _contourMaxMin(_theVariable, 1) = minimum
            TemporarySetColorMapContourLevelsHelper(_theVariable)
        End Sub
        ''' <summary>
        ''' Not serialized itself; the level counts travel through XMLNumLevels, and if that array
        ''' was never loaded it is created here with 10 levels for every variable.
        ''' </summary>
        <XmlIgnore()>
        Public Property NumContourLevels As Integer
            Set(value As Integer)
                If _contourNumLevels Is Nothing Then
                    ReDim _contourNumLevels(UBound(VariableNames))
                    For i = 0 To UBound(VariableNames)
                        _contourNumLevels(i) = 10
                    Next
                End If
                _contourNumLevels(_theVariable) = value
                TemporarySetColorMapContourLevelsHelper(_theVariable)
            End Set
            Get
                If _contourNumLevels Is Nothing Then
                    ReDim _contourNumLevels(UBound(VariableNames))
                    For i = 0 To UBound(VariableNames)
                        _contourNumLevels(i) = 10
                    Next
                End If
                Return _contourNumLevels(_theVariable)
            End Get
        End Property
        ''' <summary>
        ''' Per-variable digit count, created lazily with -1 for every variable; the setter only
        ''' stores the value, and the color map's Digits picks it up when VariableIndex or
        ''' Initialize next applies it.
        ''' </summary>
        <XmlIgnore()>
        Public Property ContourDigits As Integer
            Set(value As Integer)
                If _contourDigits Is Nothing Then
                    ReDim _contourDigits(UBound(VariableNames))
                    For i = 0 To UBound(VariableNames)
                        _contourDigits(i) = - 1
                    Next
                End If
                _contourDigits(_theVariable) = value
            End Set
            Get
                If _contourDigits Is Nothing Then
                    ReDim _contourDigits(UBound(VariableNames))
                    For i = 0 To UBound(VariableNames)
                        _contourDigits(i) = - 1
                    Next
                End If
                Return _contourDigits(_theVariable)
            End Get
        End Property
        ''' <summary>
        ''' Default property, so instance(i) reads the contour maximum of any variable i without
        ''' changing the selection.
        ''' </summary>
        Default Public ReadOnly Property TheMaxValue(ByVal theVarIndex As Integer) As Double
            Get
                Return _contourMaxMin(theVarIndex, 0)
            End Get
        End Property
        Public ReadOnly Property TheMinValue(ByVal theVarIndex As Integer) As Double
            Get
                Return _contourMaxMin(theVarIndex, 1)
            End Get
        End Property

        ''' <summary>
        ''' Value1 to Value3 are the three iso values of the selected variable; each setter flags
        ''' NeedToRecalculate so the surfaces are rebuilt.
        ''' </summary>
        <XmlIgnore()>
        Public Property Value1 As Double
            Set(value As Double)
                _theValues(_theVariable, 0) = value
                NeedToRecalculate = True
            End Set
            Get
                Return _theValues(_theVariable, 0)
            End Get
        End Property
        <XmlIgnore()>
        Public Property Value2 As Double
            Set(value As Double)
                _theValues(_theVariable, 1) = value
                NeedToRecalculate = True
            End Set
            Get
                Return _theValues(_theVariable, 1)
            End Get
        End Property
        <XmlIgnore()>
        Public Property Value3 As Double
            Set(value As Double)
                _theValues(_theVariable, 2) = value
                NeedToRecalculate = True
            End Set
            Get
                Return _theValues(_theVariable, 2)
            End Get
        End Property
        ''' <summary>
        ''' The setter stores any value, but only refreshes the color map levels and digits when the
        ''' range and level arrays exist and the index lies within the range array.
        ''' </summary>
        Public Property VariableIndex As Integer
            Set(value As Integer)
                _theVariable = value
                If Not _contourMaxMin Is Nothing AndAlso Not _contourNumLevels Is Nothing AndAlso _theVariable >= 0 AndAlso _theVariable <= UBound(_contourMaxMin) Then
                    TemporarySetColorMapContourLevelsHelper(_theVariable)
                    If Not _contourDigits Is Nothing Then
                        Me.GetColorMap.Digits = _contourDigits(_theVariable)
                    End If
                End If
            End Set
            Get
                Return _theVariable
            End Get
        End Property
        Public Property ShowLegend As Boolean
            Set(value As Boolean)
                _blnShowLegend = value
            End Set
            Get
                Return _blnShowLegend
            End Get
        End Property
        ''' <summary>
        ''' Changing where the surface is drawn sets NeedToRecalculate, unlike the legend,
        ''' translucency and alpha setters, which only store the value.
        ''' </summary>
        Public Property DrawAt As Integer
            Set(value As Integer)
                _intDrawAt = value
                NeedToRecalculate = True
            End Set
            Get
                Return _intDrawAt
            End Get
        End Property
        Public Property ShowTranslucency As Boolean
            Set(value As Boolean)
                _showTranslucency = value
            End Set
            Get
                Return _showTranslucency
            End Get
        End Property
        Public Property AlphaValue As Double
            Set(value As Double)
                _alphaValue = value
            End Set
            Get
                Return _alphaValue
            End Get
        End Property
        ''' <summary>
        ''' The array properties are written to XML as strings through the Conversion helpers; each
        ''' setter replaces the whole array with the parsed result.
        ''' </summary>
        <XmlElement("Default_MaxMin_List")>
        Public Property XMLDefaultMaxMin As String
            Set(value As String)
                _defaultMaxMin = Conversion.StringToArray2D_Double(value)
            End Set
            Get
                Return Conversion.Array2DToString(_defaultMaxMin, - 1)
            End Get
        End Property
        <XmlElement("Level_Value_List")>
        Public Property XMLLevelMaxMin As String
            Set(value As String)
                _contourMaxMin = Conversion.StringToArray2D_Double(value)
                ' During deserialization the elements can arrive in any order, so the color map is
                ' only refreshed once both the range and the level counts are present and a valid
                ' variable is selected.
                If Not _contourMaxMin Is Nothing AndAlso Not _contourNumLevels Is Nothing AndAlso _theVariable >= 0 AndAlso _theVariable <= UBound(_contourMaxMin) Then
                    TemporarySetColorMapContourLevelsHelper(_theVariable)
                    If Not _contourDigits Is Nothing Then
                        Me.GetColorMap.Digits = _contourDigits(_theVariable)
                    End If
                End If
            End Set
            Get
                Return Conversion.Array2DToString(_contourMaxMin, - 1)
            End Get
        End Property
        <XmlElement("Num_Levels_List")>
        Public Property XMLNumLevels As String
            Set(value As String)
                _contourNumLevels = Conversion.StringToArray1D_Integer(value)
                If Not _contourMaxMin Is Nothing AndAlso Not _contourNumLevels Is Nothing AndAlso _theVariable >= 0 AndAlso _theVariable <= UBound(_contourMaxMin) Then
                    TemporarySetColorMapContourLevelsHelper(_theVariable)
                    If Not _contourDigits Is Nothing Then
                        Me.GetColorMap.Digits = _contourDigits(_theVariable)
                    End If
                End If
            End Set
            Get
                Return Conversion.Array1DToString(_contourNumLevels, - 1)
            End Get
        End Property
        <XmlElement("Num_Digits_List")>
        Public Property XMLDigits As String
            Set(value As String)
                ' Unlike the range and level setters, reading digits back does not touch the color
                ' map.
                _contourDigits = Conversion.StringToArray1D_Integer(value)
            End Set
            Get
                Return Conversion.Array1DToString(_contourDigits, - 1)
            End Get
        End Property
        <XmlElement("V_List")>
        Public Property XMLValues As String
            Set(value As String)
                _theValues = Conversion.StringToArray2D_Double(value)
            End Set
            Get
                Return Conversion.Array2DToString(_theValues, - 1)
            End Get
        End Property
        ''' <summary>
        ''' Spreads the level count evenly from minimum to maximum, both included; the levels are
        ''' handed to the inherited SetColorMapContourLevels.
        ''' </summary>
        Private Sub TemporarySetColorMapContourLevelsHelper(ByVal variableIndex As Integer)
            Dim levels(_contourNumLevels(variableIndex) - 1) As Double
            For i = 0 To levels.Length - 1
                ' For example, minimum 0, maximum 90 and 10 levels give a step of 90 / 9 = 10,
                ' producing levels 0, 10, 20 up to 90.
                levels(i) = _contourMaxMin(variableIndex, 1) + i * (_contourMaxMin(variableIndex, 0) - _contourMaxMin(variableIndex, 1)) / (levels.Length - 1)
            Next
            SetColorMapContourLevels(levels)
        End Sub
    End Class

    ''' <summary>
    ''' One section with an ID, title and coordinate plus one polyline per surface; the polylines
    ''' are persisted through the Data and DataCounts strings and rebuilt from them on load.
    ''' </summary>
    <Serializable()>
    Public Class OneCrossSection
        Implements ICloneable
        ''' <summary>
        ''' Starts True, so a new section counts as unsaved; Title, Coordinate and rebuilding from
        ''' XML set it again, while MarkAsSaved clears it.
        ''' </summary>
        Private _notSaved As Boolean = True
        Private _id As Integer = 0
        Private _title As String = ""
        Private _coordinate As Double = 0.0 '_yz_6553
        Private _surfaceLines As New List(Of Polygon2d)
        ''' <summary>
        ''' Holds the parsed Data string until DataCounts has also been read; both buffers are
        ''' cleared after the polylines are rebuilt.
        ''' </summary>
        Private _data(,,) As Double = Nothing
        Private _dataCounts() As Integer = Nothing

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="surfaceCount"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal surfaceCount As Integer)
            ' Creates one empty polyline per surface; a count of zero or less leaves the list
            ' empty.
            For i As Integer = 0 To surfaceCount - 1
                _surfaceLines.Add(New Polygon2d())
            Next
        End Sub

        ''' <summary>
        ''' Copy constructor
        ''' </summary>
        ''' <param name="cs"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal cs As OneCrossSection)
            ' The field initializer has already created an empty surface list, so MemberCopy fills
            ' that list rather than a Nothing.
            MemberCopy(cs)
        End Sub

        <XmlIgnore()>
        Public Property ID As Integer                      'NFEM_2d-3d_6464 
            Get
                Return _id
            End Get
            Set(ByVal newValue As Integer)
                ' Changing the ID does not mark the section unsaved, unlike Title and Coordinate.
                If (Me._id <> newValue) Then
                    Me._id = newValue
                End If
            End Set
        End Property

        Public Property Title As String
            Get
                Return _title
            End Get
            Set(ByVal newValue As String)
                If (Me._title <> newValue) Then
                    Me._title = newValue
                    Me._notSaved = True
                End If
            End Set
        End Property

        Public Property Coordinate As Double
            Get
                Return _coordinate
            End Get
            Set(ByVal newValue As Double)
                If (Me._coordinate <> newValue) Then
                    Me._coordinate = newValue
                    Me._notSaved = True
                End If
            End Set
        End Property
        'amount of points in each surface
        Public Property DataCounts As String
            Get
                ' The count string is built from the live polylines on each read, one entry per
                ' surface, rather than from _dataCounts.
                Dim localDataCounts(_surfaceLines.Count - 1) As Integer
                For i As Integer = 0 To localDataCounts.GetLength(0) - 1
                    localDataCounts(i) = _surfaceLines(i).Count
                Next

                Return Conversion.Array1DToString(localDataCounts, - 1)
            End Get
            Set(ByVal newValue As String)
                ' Whichever of DataCounts and Data is read second finds both buffers set and
                ' triggers the rebuild; the first only parks its array.
                _dataCounts = Conversion.StringToArray1D_Integer(newValue)
                If ((_dataCounts IsNot Nothing) AndAlso (_data IsNot Nothing)) Then
                    BuildSurfaceLineArray()
                End If
            End Set
        End Property

        <XmlIgnore()>
        Public Property SurfaceLines As List(Of Polygon2d)
            Get
                Return _surfaceLines
            End Get
            Set(ByVal value As List(Of Polygon2d))
                _surfaceLines = value
            End Set
        End Property

        ''' <summary>
        ''' Packs the polylines into a [surface, point, X/Y] array sized to the longest polyline;
        ''' for polylines of 3 and 5 points the array is 2 by 5 by 2, and the unused slots of the
        ''' first stay 0, which is why DataCounts is stored alongside.
        ''' </summary>
        Public Property Data As String
            Get
                Dim nSurfaces As Integer = _surfaceLines.Count
                Dim maxPoints As Integer = 0
                For Each polyline As Polygon2d In _surfaceLines
                    If (maxPoints < polyline.Count) Then
                        maxPoints = polyline.Count
                    End If
                Next
                Dim localData(nSurfaces - 1, maxPoints - 1, 1) As Double
                For i As Integer = 0 To _surfaceLines.Count - 1
                    For j As Integer = 0 To _surfaceLines(i).Count - 1
                        localData(i, j, 0) = _surfaceLines(i)(j).X
                        localData(i, j, 1) = _surfaceLines(i)(j).Y
                    Next
                Next
                Return Conversion.Array3DToString(localData, - 1)
            End Get
            Set(ByVal newValue As String)
                ' Parsed data waits in _data until the counts are also available, then the
                ' polylines are rebuilt.
                _data = Conversion.StringToArray3D_Double(newValue)
                If ((_dataCounts IsNot Nothing) AndAlso (_data IsNot Nothing)) Then
                    BuildSurfaceLineArray()
                End If
            End Set
        End Property


        ''' <summary>
        ''' Clone
        ''' </summary>
        ''' <remarks></remarks>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New OneCrossSection(Me)
        End Function

        ''' <summary>
        ''' Resizes the surface list to the number of counts, empties every polyline, and refills
        ''' each from its first count points, so the zero padding written by the Data getter is
        ''' dropped.
        ''' </summary>
        Private Sub BuildSurfaceLineArray()
            ' The number of surfaces in the point array must equal the number of counts; otherwise
            ' the load fails instead of pairing points with the wrong surface.
            If (_data.GetLength(0) <> _dataCounts.GetLength(0)) Then
                Throw New IndexOutOfRangeException("Data integrity error")
            End If

            ' Extra polylines beyond the loaded surface count are removed before the remaining
            ' ones are cleared and refilled.
            If (_surfaceLines.Count > _dataCounts.GetLength(0)) Then
                _surfaceLines.RemoveRange(_dataCounts.GetLength(0), (_surfaceLines.Count - _dataCounts.GetLength(0)))
            End If

            For i As Integer = 0 To _dataCounts.GetLength(0) - 1
                If (_surfaceLines.Count <= i) Then
                    _surfaceLines.Add(New Polygon2d())
                Else
                    _surfaceLines(i).Clear()
                End If
            Next

            For i As Integer = 0 To _data.GetLength(0) - 1
                ' Reads only as many points as that surface's count, for example 3 of the 5 padded
                ' slots.
                For j As Integer = 0 To _dataCounts(i) - 1
                    _surfaceLines(i).Add(New Vector2d(_data(i, j, 0), _data(i, j, 1)))
                Next
            Next

            ' Dropping both buffers means a later single XML setter cannot trigger a rebuild from
            ' stale data; the section is then marked unsaved.
            _data = Nothing
            _dataCounts = Nothing
            _notSaved = True
        End Sub

        Public Sub GetFullSurfaceLines(ByRef fsl As List(Of Polygon2d), ByRef jp As List(Of Double))
            ' Passes the live surface polylines to the shared geometry routine, which fills fsl
            ' and jp through the ByRef arguments.
            SYMENIAUtilities.Geometry.GetFullSurfaceLines(SurfaceLines, fsl, jp)
        End Sub

        Public Overridable Function NeedsSaving() As Boolean
            Return Me._notSaved
        End Function

        'Mark as Saved
        Public Overridable Sub MarkAsSaved()
            Me._notSaved = False
        End Sub
        ''' <summary>
        ''' Copy another object to this object
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <remarks></remarks>
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            ' Copies the ID, title, coordinate and surfaces, not the saved flag; copying an object
            ' onto itself does nothing.
            If (Not Object.ReferenceEquals(Me, obj)) Then
                Dim cpy As OneCrossSection = CType(obj, OneCrossSection)
                Me._id = cpy._id
                Me._title = cpy._title
                Me._coordinate = cpy._coordinate
                If (cpy._surfaceLines Is Nothing) Then               'NFEM_2D-3D_6341
                    Me._surfaceLines.Clear()
                Else
                    ' Trims this list to the source's surface count so no surfaces from before the
                    ' copy remain.
                    If (Me._surfaceLines.Count > cpy._surfaceLines.Count) Then
                        Me._surfaceLines.RemoveRange(cpy._surfaceLines.Count, Me._surfaceLines.Count - cpy._surfaceLines.Count)
                    End If
                End If
                If (cpy._surfaceLines IsNot Nothing) Then               'NFEM_2D-3D_6341
                    For i As Integer = 0 To cpy._surfaceLines.Count - 1
                        If (Me._surfaceLines.Count <= i) Then
                            Me._surfaceLines.Add(New Polygon2d())
                        Else
                            Me._surfaceLines(i).Clear()
                        End If
                    Next

                    For i As Integer = 0 To cpy._surfaceLines.Count - 1
                        ' Each slot is replaced with a polyline constructed from the source's, so
                        ' the two sections do not share polyline objects.
                        Me._surfaceLines(i) = New Polygon2d(cpy._surfaceLines(i))
                    Next
                End If
                ' Pending XML buffers are discarded so a later Data or DataCounts read cannot
                ' overwrite the copied surfaces with older data.
                Me._data = Nothing
                Me._dataCounts = Nothing
            End If
        End Sub

        Public Overridable Sub Validate()

        End Sub

    End Class

End Namespace
