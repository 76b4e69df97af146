' Holds shared constants and lookup helpers for the model layer: display precisions and their
' thresholds, translations between enumerations and display strings or native algorithm values, a
' rotation helper for directional point symbols, and small serializable geometry types. Most
' helpers are pure Select Case maps that return a fallback value for unmatched input rather than
' throwing. Name lists and their reverse lookups depend on exact string matches, so the color
' scheme names and the mesh spacing titles must stay in step with their reverse functions. One
' PointSymbolOrienter is built during shared initialization and exposed as a shared field for
' reuse.
Namespace SVSFEModels
Partial Public Class GeneralDEF
    Public Const GEODECIMALS = 3 'number of decimal places to display regarding geometry values (coordinates, dimensions...)
    Public Const ANGLECIMALS = 1 ' number of decimal places to display regarding angles
    Public Const FOSDECIMALS = 3 ' number of decimal places to display regarding FoS
    Public Const GITIRANAPARAMETERDECIMALS = 5 ' number of decimal places to display regarding GITIRANAParameters for Aashto Liquefaction Methods
    Public Const TIMEDECIMALS = 4
    Public Const FULLDECIMALS = 9
    ''' <summary>
    ''' Math.Pow(10, -9) is 1E-9. Rounding it to FULLDECIMALS places snaps it to the nearest
    ''' representable value, so the threshold equals the smallest step that full precision can show.
    ''' </summary>
    Public Shared ReadOnly FULLDECTHRESH As Double = Math.Round(Math.Pow(10, -1 * FULLDECIMALS), FULLDECIMALS)
    ''' <summary>
    ''' Evaluates to 0.001, the smallest nonzero step visible when geometry is shown with
    ''' GEODECIMALS places.
    ''' </summary>
    Public Shared ReadOnly GEODECTHRESH As Double = Math.Round(Math.Pow(10, -1 * GEODECIMALS), GEODECIMALS)
    ''' <summary>
    ''' 10^30 is evaluated as a Double, then negated to -1E30 and narrowed to Single. That value is
    ''' well inside the Single range of about ±3.4E38.
    ''' </summary>
    Private Const SINGLETOLERANCE As Single = -1*10^30 ' to ensure that when we write these in a file, we can read the file without obtaining number out of range for single precisions
    Public Const GISLIMIT As Single = 500000000
    Public Const MAX_REGION_NAME_LENGTH As Integer = 60
    Public Const SensitivityGlobalNumber As Integer = 3
    Public Const RandomFieldPropertyNumber As Integer = 5
    Public Const Max_Points As Integer = 1000
    ''' <summary>
    ''' Graph_Min and Graph_Max form a symmetric pair, -1E20 and 1E20, both far inside the Single
    ''' range.
    ''' </summary>
    Public Const Graph_Min As Single = -1.0E+20F
    Public Const Graph_Max As Single = 1.0E+20F

    ''' <summary>
    ''' Returns a key string rather than translated text. DATA and CONSTANT give "TR_" keys of the
    ''' same form passed to Language.Translate elsewhere in this class, while MESH gives plain
    ''' "Mesh". Any value without a case falls through to an empty string.
    ''' </summary>
    Public Shared Function SurfaceDefinitionsOptionsName(ByVal theSurfaceDefinitionsOptions As SURFACE_DEFINITION_OPTIONS) As String
        Select Case theSurfaceDefinitionsOptions
            Case SURFACE_DEFINITION_OPTIONS.DATA
                Return "TR_Grid"
            Case SURFACE_DEFINITION_OPTIONS.CONSTANT
                Return "TR_Constant"
            Case SURFACE_DEFINITION_OPTIONS.MESH
                Return "Mesh"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Maps each KRIGGING_VARIOGRAM member one-to-one onto the native Semivariogram enum, with
    ''' POWER mapping to PowerLog. Any value without a case silently becomes Quadratic instead of
    ''' raising an error. A member added to the enum without a matching case here therefore runs as
    ''' a quadratic variogram.
    ''' </summary>
    Public Shared Function ToNative(variogram As KRIGGING_VARIOGRAM) As NativeAlgorithms.Semivariogram
        Select Case variogram
            Case GeneralDEF.KRIGGING_VARIOGRAM.CIRCULAR
                Return NativeAlgorithms.Semivariogram.Circular
            Case GeneralDEF.KRIGGING_VARIOGRAM.EXPONENTIAL
                Return NativeAlgorithms.Semivariogram.Exponential
            Case GeneralDEF.KRIGGING_VARIOGRAM.GAUSSIAN
                Return NativeAlgorithms.Semivariogram.Gaussian
            Case GeneralDEF.KRIGGING_VARIOGRAM.POWER
                Return NativeAlgorithms.Semivariogram.PowerLog
            Case GeneralDEF.KRIGGING_VARIOGRAM.QUADRATIC
                Return NativeAlgorithms.Semivariogram.Quadratic
            Case GeneralDEF.KRIGGING_VARIOGRAM.SPHERICAL
                Return NativeAlgorithms.Semivariogram.Spherical
            Case GeneralDEF.KRIGGING_VARIOGRAM.WAVE
                Return NativeAlgorithms.Semivariogram.Wave
            Case Else
                Return NativeAlgorithms.Semivariogram.Quadratic
        End Select
    End Function

    ''' <summary>
    ''' Maps kriging point-selection choices to the native enum. Both NEAREST_N and any value
    ''' without a case yield NearestPoints, so an unknown choice behaves like a nearest-points
    ''' search.
    ''' </summary>
    Public Shared Function ToNative(pointSelection As KRIGGING_POINT_SELECTION) As NativeAlgorithms.PointSelection
        Select Case pointSelection
            Case GeneralDEF.KRIGGING_POINT_SELECTION.ALL
                Return NativeAlgorithms.PointSelection.All
            Case GeneralDEF.KRIGGING_POINT_SELECTION.NEAREST_N
                Return NativeAlgorithms.PointSelection.NearestPoints
            Case GeneralDEF.KRIGGING_POINT_SELECTION.OCTANT
                Return NativeAlgorithms.PointSelection.Octant
            Case GeneralDEF.KRIGGING_POINT_SELECTION.POINTS_IN_RADIUS
                Return NativeAlgorithms.PointSelection.RadiusSearch
            Case Else
                Return NativeAlgorithms.PointSelection.NearestPoints
        End Select
    End Function
    ''' <summary>
    ''' Builds a new ArrayList on every call, so a caller that edits the returned list does not
    ''' affect later calls. The 20 strings are untranslated display names. Each one must match a
    ''' Case label in GetColorSchemeFromName exactly, or choosing it resolves to the Classic scheme.
    ''' </summary>
    Public Shared Function GetColorSchemeNames() As ArrayList
        Return New ArrayList From {
            "Classic",
            "Grey",
            "Autumn",
            "Pastels",
            "Blue & Brown",
            "Green & Brown",
            "Blue & Green",
            "Temperature",
            "True Temperature C",
            "Red Gradient",
            "Factor of Safety",
            "Customize",
            "True Temperature F",
            "Cividis",
            "Inferno",
            "Magma", "Plasma",
            "Viridis",
            "Bilinear",
            "Factor of Safety (user defined)"
        }
    End Function

    ''' <summary>
    ''' Reverse lookup for GetColorSchemeNames, matching on the whole string. Any name that is not
    ''' listed, including an empty or misspelled one, falls back to DEFAULT. That is the same result
    ''' as "Classic", so a typo cannot be told apart from choosing Classic.
    ''' </summary>
    Public Shared Function GetColorSchemeFromName(schemeName As String) As COLOR_SCHEME
        Select Case schemeName
            Case "Classic"
                Return COLOR_SCHEME.DEFAULT
            Case "Grey"
                Return COLOR_SCHEME.GREY
            Case "Autumn"
                Return COLOR_SCHEME.AUTUMN
            Case "Pastels"
                Return COLOR_SCHEME.PASTELS
            Case "Blue & Brown"
                Return COLOR_SCHEME.BLUE_BROWN
            Case "Green & Brown"
                Return COLOR_SCHEME.GREEN_BROWN
            Case "Blue & Green"
                Return COLOR_SCHEME.BLUE_GREEN
            Case "Temperature"
                Return COLOR_SCHEME.TEMPERATURE
            Case "True Temperature C"
                Return COLOR_SCHEME.TRUE_TEMPERATURE
            Case "Red Gradient"
                Return COLOR_SCHEME.RED
            Case "Factor of Safety"
                Return COLOR_SCHEME.SLOPE_FOS
            Case "Customize"
                Return COLOR_SCHEME.CUSTOMIZE
            Case "True Temperature F"
                Return COLOR_SCHEME.TRUE_TEMPERATURE_IMPERIAL
            Case "Cividis"
                Return COLOR_SCHEME.CIVIDIS
            Case "Inferno"
                Return COLOR_SCHEME.INFERNO
            Case "Magma"
                Return COLOR_SCHEME.MAGMA
            Case "Plasma"
                Return COLOR_SCHEME.PLASMA
            Case "Viridis"
                Return COLOR_SCHEME.VIRIDIS
            Case "Bilinear"
                Return COLOR_SCHEME.BILINEAR
            Case "Factor of Safety (user defined)"
                Return COLOR_SCHEME.SLOPE_CUSTOM_FOS
            Case Else
                Return COLOR_SCHEME.DEFAULT
        End Select
    End Function

    ''' <summary>
    ''' Groups directional symbols into families of four, ordered up, right, down, left. One
    ''' rotation step moves to the next entry, a quarter turn clockwise.
    ''' </summary>
    Public Class PointSymbolOrienter
        ''' <summary>
        ''' Each inner list is one family, and its order defines the rotation sequence.
        ''' GetRotatedSymbol relies on every family having the same up-right-down-left ordering.
        ''' </summary>
        Private _symbolFamilies As List(Of List(Of POINT_SYMBOL))

        ''' <summary>
        ''' Builds four families: filled arrows, outline arrows, filled equilateral triangles and
        ''' outline equilateral triangles. Reordering entries within a family changes the direction
        ''' every rotation produces.
        ''' </summary>
        Public Sub New()
            _symbolFamilies = New List(Of List(Of POINT_SYMBOL))

            Dim lstSymbols As New List(Of POINT_SYMBOL)
            lstSymbols.Add(POINT_SYMBOL.ARROW_UP_FILLED)
            lstSymbols.Add(POINT_SYMBOL.ARROW_RIGHT_FILLED)
            lstSymbols.Add(POINT_SYMBOL.ARROW_DOWN_FILLED)
            lstSymbols.Add(POINT_SYMBOL.ARROW_LEFT_FILLED)
            _symbolFamilies.Add(lstSymbols)

            lstSymbols = New List(Of POINT_SYMBOL)
            lstSymbols.Add(POINT_SYMBOL.ARROW_UP_OUTLINE)
            lstSymbols.Add(POINT_SYMBOL.ARROW_RIGHT_OUTLINE)
            lstSymbols.Add(POINT_SYMBOL.ARROW_DOWN_OUTLINE)
            lstSymbols.Add(POINT_SYMBOL.ARROW_LEFT_OUTLINE)
            _symbolFamilies.Add(lstSymbols)

            lstSymbols = New List(Of POINT_SYMBOL)
            lstSymbols.Add(POINT_SYMBOL.EQUILATERAL_UP_TRIANGLE_FILLED)
            lstSymbols.Add(POINT_SYMBOL.EQUILATERAL_RIGHT_TRIANGLE_FILLED)
            lstSymbols.Add(POINT_SYMBOL.EQUILATERAL_DOWN_TRIANGLE_FILLED)
            lstSymbols.Add(POINT_SYMBOL.EQUILATERAL_LEFT_TRIANGLE_FILLED)
            _symbolFamilies.Add(lstSymbols)

            lstSymbols = New List(Of POINT_SYMBOL)
            lstSymbols.Add(POINT_SYMBOL.EQUILATERAL_UP_TRIANGLE_OUTLINE)
            lstSymbols.Add(POINT_SYMBOL.EQUILATERAL_RIGHT_TRIANGLE_OUTLINE)
            lstSymbols.Add(POINT_SYMBOL.EQUILATERAL_DOWN_TRIANGLE_OUTLINE)
            lstSymbols.Add(POINT_SYMBOL.EQUILATERAL_LEFT_TRIANGLE_OUTLINE)
            _symbolFamilies.Add(lstSymbols)
        End Sub

        ''' <summary>
        ''' Searches the families in order and rotates within the first one that contains srcSymbol.
        ''' Symbols outside every family, such as circles or squares, are returned unchanged
        ''' whatever numRotations is. Because VB's Mod keeps the sign of the dividend, idx +
        ''' numRotations must not be negative. For example, index 0 with -1 gives -1, which is not a
        ''' valid list index.
        ''' </summary>
        Public Function GetRotatedSymbol(srcSymbol As POINT_SYMBOL, numRotations As Integer) As POINT_SYMBOL
            For Each symbolList As List(Of POINT_SYMBOL) In _symbolFamilies
                Dim idx As Integer = symbolList.IndexOf(srcSymbol)
                If idx <> -1 Then
                    ' Wraps around the family. For example, ARROW_UP_FILLED is at index 0, and 5
                    ' rotations give (0 + 5) Mod 4 = 1, which is ARROW_RIGHT_FILLED.
                    ' ARROW_LEFT_OUTLINE is at index 3, and 1 rotation gives 4 Mod 4 = 0, which is
                    ' ARROW_UP_OUTLINE.
                    Return symbolList((idx + numRotations) Mod symbolList.Count)
                End If
            Next
            Return srcSymbol
        End Function

    End Class
    ''' <summary>
    ''' Created once during shared initialization of GeneralDEF. Its families are never changed
    ''' after construction, so every user of this field sees the same rotation table.
    ''' </summary>
    Public Shared SymbolOrienter As PointSymbolOrienter = New PointSymbolOrienter

    ''' <summary>
    ''' Returns the user-facing name of a symbol through GlobalSettings.Language, passing one "TR_"
    ''' key per symbol. Any symbol without a case returns the literal "Unknown", which is not
    ''' translated.
    ''' </summary>
    Public Shared Function GetDescription(pointSymbol As POINT_SYMBOL) As String
        Select Case pointSymbol
            Case POINT_SYMBOL.NO_SYMBOL
                Return GlobalSettings.Language.Translate("TR_NoSymbol")
            Case POINT_SYMBOL.CIRCLE_FILLED
                Return GlobalSettings.Language.Translate("TR_CircleFilled")
            Case POINT_SYMBOL.CIRCLE_OUTLINE
                Return GlobalSettings.Language.Translate("TR_CircleOutline")
            Case POINT_SYMBOL.ARROW_UP_FILLED
                Return GlobalSettings.Language.Translate("TR_ArrowUpFilled")
            Case POINT_SYMBOL.ARROW_UP_OUTLINE
                Return GlobalSettings.Language.Translate("TR_ArrowUpOutline")
            Case POINT_SYMBOL.ARROW_DOWN_FILLED
                Return GlobalSettings.Language.Translate("TR_ArrowDownFilled")
            Case POINT_SYMBOL.ARROW_DOWN_OUTLINE
                Return GlobalSettings.Language.Translate("TR_ArrowDownOutline")
            Case POINT_SYMBOL.ARROW_LEFT_FILLED
                Return GlobalSettings.Language.Translate("TR_LeftFilled")
            Case POINT_SYMBOL.ARROW_LEFT_OUTLINE
                Return GlobalSettings.Language.Translate("TR_LeftOutline")
            Case POINT_SYMBOL.ARROW_RIGHT_FILLED
                Return GlobalSettings.Language.Translate("TR_RightFilled")
            Case POINT_SYMBOL.ARROW_RIGHT_OUTLINE
                Return GlobalSettings.Language.Translate("TR_RightOutline")
            Case POINT_SYMBOL.EQUILATERAL_DOWN_TRIANGLE_FILLED
                Return GlobalSettings.Language.Translate("TR_EquilateralDownTriangleFilled")
            Case POINT_SYMBOL.EQUILATERAL_DOWN_TRIANGLE_OUTLINE
                Return GlobalSettings.Language.Translate("TR_EquilateralDownTriangleOutline")
            Case POINT_SYMBOL.EQUILATERAL_LEFT_TRIANGLE_FILLED
                Return GlobalSettings.Language.Translate("TR_EquilateralLeftTriangleFilled")
            Case POINT_SYMBOL.EQUILATERAL_LEFT_TRIANGLE_OUTLINE
                Return GlobalSettings.Language.Translate("TR_EquilateralLeftTriangleOutline")
            Case POINT_SYMBOL.EQUILATERAL_RIGHT_TRIANGLE_FILLED
                Return GlobalSettings.Language.Translate("TR_EquilateralRightTriangleFilled")
            Case POINT_SYMBOL.EQUILATERAL_RIGHT_TRIANGLE_OUTLINE
                Return GlobalSettings.Language.Translate("TR_EquilateralRightTriangleOutline")
            Case POINT_SYMBOL.EQUILATERAL_UP_TRIANGLE_FILLED
                Return GlobalSettings.Language.Translate("TR_EquilateralUpTriangleFilled")
            Case POINT_SYMBOL.EQUILATERAL_UP_TRIANGLE_OUTLINE
                Return GlobalSettings.Language.Translate("TR_EquilateralUpTriangleOutline")
            Case POINT_SYMBOL.RIGHT_TRIANGLE_FILLED
                Return GlobalSettings.Language.Translate("TR_RightTriangleFilled")
            Case POINT_SYMBOL.RIGHT_TRIANGLE_OUTLINE
                Return GlobalSettings.Language.Translate("TR_RightTriangleOutline")
            Case POINT_SYMBOL.OFFSET_CIRCLE_WITH_LINE
                Return GlobalSettings.Language.Translate("TR_OffsetCircleWithLine")
            Case POINT_SYMBOL.OFFSET_TRIANGLE_WITH_LINE
                Return GlobalSettings.Language.Translate("TR_OffsetTriangleWithLine")
            Case POINT_SYMBOL.OFFSET_ARROW_IN
                Return GlobalSettings.Language.Translate("TR_OffsetArrowIn")
            Case POINT_SYMBOL.OFFSET_ARROW_OUT
                Return GlobalSettings.Language.Translate("TR_OffsetArrowOut")
            Case POINT_SYMBOL.SQUARE_FILLED
                Return GlobalSettings.Language.Translate("TR_SquareFilled")
            Case POINT_SYMBOL.SQUARE_OUTLINE
                Return GlobalSettings.Language.Translate("TR_SquareOutline")
            Case POINT_SYMBOL.DIAMOND_FILLED
                Return GlobalSettings.Language.Translate("TR_DiamondFilled")
            Case POINT_SYMBOL.DIAMOND_OUTLINE
                Return GlobalSettings.Language.Translate("TR_DiamondOutline")
            Case POINT_SYMBOL.PENTAGON_FILLED
                Return GlobalSettings.Language.Translate("TR_PentagonFilled")
            Case POINT_SYMBOL.PENTAGON_OUTLINE
                Return GlobalSettings.Language.Translate("TR_PentagonOutline")
            Case POINT_SYMBOL.HEXAGON_FILLED
                Return GlobalSettings.Language.Translate("TR_HexagonFilled")
            Case POINT_SYMBOL.HEXAGON_OUTLINE
                Return GlobalSettings.Language.Translate("TR_HexagonOutline")
            Case POINT_SYMBOL.SPHERE_FILLED
                Return GlobalSettings.Language.Translate("TR_SphereFilled")
            Case POINT_SYMBOL.SPHERE_OUTLINE
                Return GlobalSettings.Language.Translate("TR_SphereOutline")
            Case POINT_SYMBOL.TETRAHEDRON_FILLED
                Return GlobalSettings.Language.Translate("TR_TetrahedronFilled")
            Case POINT_SYMBOL.TETRAHEDRON_OUTLINE
                Return GlobalSettings.Language.Translate("TR_TetrahedronOutline")
            Case POINT_SYMBOL.CUBE_FILLED
                Return GlobalSettings.Language.Translate("TR_CubeFilled")
            Case POINT_SYMBOL.CUBE_OUTLINE
                Return GlobalSettings.Language.Translate("TR_CubeOutline")
            Case POINT_SYMBOL.OCTAHEDRON_FILLED
                Return GlobalSettings.Language.Translate("TR_OctahedronFilled")
            Case POINT_SYMBOL.OCTAHEDRON_OUTLINE
                Return GlobalSettings.Language.Translate("TR_OctahedronOutline")
            Case POINT_SYMBOL.DODECAHEDRON_FILLED
                Return GlobalSettings.Language.Translate("TR_DodecahedronFilled")
            Case POINT_SYMBOL.DODECAHEDRON_OUTLINE
                Return GlobalSettings.Language.Translate("TR_DodecahedronOutline")
            Case POINT_SYMBOL.ICOSAHEDRON_FILLED
                Return GlobalSettings.Language.Translate("TR_IcosahedronFilled")
            Case POINT_SYMBOL.ICOSAHEDRON_OUTLINE
                Return GlobalSettings.Language.Translate("TR_IcosahedronOutline")
            Case POINT_SYMBOL.CROSS_HAIRS
                Return GlobalSettings.Language.Translate("TR_CrossHairs")
            Case POINT_SYMBOL.CROSS_X
                Return GlobalSettings.Language.Translate("TR_CrossX")
            Case POINT_SYMBOL.RETICLE
                Return GlobalSettings.Language.Translate("TR_Reticle")
            Case POINT_SYMBOL.WATERTABLE
                Return GlobalSettings.Language.Translate("TR_WaterTable")
            Case POINT_SYMBOL.SLOPELIMIT_LEFT
                ' The two slope-limit symbols share one translated "SlopeLimits" text. The "_L" or
                ' "_R" suffix is appended after translation, so the suffix itself is never
                ' translated.
                Return GlobalSettings.Language.Translate("SlopeLimits") + "_L"
            Case POINT_SYMBOL.SLOPELIMIT_RIGHT
                Return GlobalSettings.Language.Translate("SlopeLimits") + "_R"
            Case Else
                Return "Unknown"
        End Select
    End Function

    ''' <summary>
    ''' Gives translated names for the two BC_WELL_TUNNEL forms. Any other value returns an empty
    ''' string, not a translation.
    ''' </summary>
    Public Shared Function Get_BCWELLTUNNELName(ByVal theFormulationType As BC_WELL_TUNNEL) As String
        Select Case theFormulationType
            Case BC_WELL_TUNNEL.LINEAR
                Return GlobalSettings.Language.Translate("TR_Linear")
            Case BC_WELL_TUNNEL.SQUARED
                Return GlobalSettings.Language.Translate("TR_Squared")
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Parameterized read-only property that maps mesh spacing option indices 0 to 3 to fixed
    ''' English titles, which are not translated. Any other index returns an empty string.
    ''' </summary>
    Public Shared ReadOnly Property GetMeshSpacingOptionTitle(meshSpacingOption As Integer) As String
        Get
            Select Case meshSpacingOption
                Case 0
                    Return "Constant"
                Case 1
                    Return "Linear Equation"
                Case 2
                    Return "Exponential Equation"
                Case 3
                    Return "Custom Equation"
            End Select
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Inverse of GetMeshSpacingOptionTitle, and the strings must match those titles exactly.
    ''' GetMeshSpacingOption(GetMeshSpacingOptionTitle(n)) returns n for 0 to 3. For any other n the
    ''' title is "", and "" maps to -1 here.
    ''' </summary>
    Public Shared ReadOnly Property GetMeshSpacingOption(meshSpacingOptionString As String) As Integer
        Get
            Select Case meshSpacingOptionString
                Case "Constant"
                    Return 0
                Case "Linear Equation"
                    Return 1
                Case "Exponential Equation"
                    Return 2
                Case "Custom Equation"
                    Return 3
                Case Else
                    Return -1
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Under IMPERIAL this returns 32.174, the standard gravitational acceleration in ft/s². Every
    ''' other UNIT_TYPE gets 1, so multiplying or dividing by the result leaves values unchanged
    ''' there.
    ''' </summary>
    Public Shared ReadOnly Property WeightToMassRefAcceleration(unitSystem As UNIT_TYPE) As Double
        Get
            If unitSystem = UNIT_TYPE.IMPERIAL Then
                Return 32.174
            Else
                Return 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Axis-aligned box stored as minimum and maximum coordinates on each of three axes. Nothing
    ''' here enforces that each minimum is at most its maximum.
    ''' </summary>
    <Serializable>
    Public Class BOUNDING_BOX
        Implements ICloneable
        ''' <summary>
        ''' The XML attribute names (Min_X and so on) are separate from the field names. Renaming a
        ''' field keeps the stored format, but changing an attribute string stops previously written
        ''' XML from filling that field.
        ''' </summary>
        <Xml.Serialization.XmlAttribute("Min_X")>
        Public MinX As Double
        <Xml.Serialization.XmlAttribute("Min_Y")>
        Public MinY As Double
        <Xml.Serialization.XmlAttribute("Min_Z")>
        Public MinZ As Double
        <Xml.Serialization.XmlAttribute("Max_X")>
        Public MaxX As Double
        <Xml.Serialization.XmlAttribute("Max_Y")>
        Public MaxY As Double
        <Xml.Serialization.XmlAttribute("Max_Z")>
        Public MaxZ As Double
        ''' <summary>
        ''' Copies all six Double fields into a new box, so the clone shares no state with the
        ''' original.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New GeneralDEF.BOUNDING_BOX With {.MinX = MinX, .MaxX = MaxX, .MinY = MinY, .MaxY = MaxY, .MinZ = MinZ, .MaxZ = MaxZ}
        End Function
    End Class

    ''' <summary>
    ''' A value type, so assigning or passing an Edge copies all its fields. Changing a copy does
    ''' not affect the Edge held in a list or array.
    ''' </summary>
    <Serializable>
    Public Structure Edge
        Public Point1 As CalroTec.Geometry.SIMPLE_2D_POINT_D
        Public Point2 As CalroTec.Geometry.SIMPLE_2D_POINT_D
        Public blnInner As Boolean
        Public PointsDirection As SYMENIAUtilities.Geometry.POINTS_DIRECTION
        Public Position As EDGE_POSITION
        ''' <summary>
        ''' This field and the three index fields below are excluded from XML. After deserialization
        ''' they hold their default values, 0 for the indices, until they are set again.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public DisplayPosition As EDGE_POSITION
        <Xml.Serialization.XmlIgnore> Public regionIndex As Integer
        <Xml.Serialization.XmlIgnore> Public polygonIndex As Integer
        <Xml.Serialization.XmlIgnore> Public pointIndex As Integer
        ''' <summary>
        ''' Fixed-point with three decimals. The "F3" literal is independent of GEODECIMALS and does
        ''' not follow it if that constant changes.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.ToString("F3")
        End Function
        ''' <summary>
        ''' Overloads is required because this shares its name with the overridden ToString. It
        ''' produces text such as "1: (...) 2: (...)", with each point's formatting left to
        ''' SIMPLE_2D_POINT_D.ToString(format).
        ''' </summary>
        Public Overloads Function ToString(format As String) As String
            Return "1: (" & Me.Point1.ToString(format) & ") 2: (" & Me.Point2.ToString(format) & ")"
        End Function
    End Structure

End Class
End Namespace
