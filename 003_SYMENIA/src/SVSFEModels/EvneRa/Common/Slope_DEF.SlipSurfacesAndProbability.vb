' Data types for 2D slip-surface records and for probability and sensitivity runs and their
' results, all shaped for XmlSerializer: public fields, parameterless constructors and short XML
' attribute names. Values that XmlSerializer cannot write compactly, or at all, go through
' companion properties. Vertex arrays become space-separated text, ten points per line.
' Two-dimensional Double arrays are flattened row by row, with their upper bounds stored at the
' end. Fields marked XmlIgnore hold runtime-only state, while UnifiedSlipDescriptor gives 2D and
' 3D slip surfaces one common summary shape.
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry

Namespace SVSFEModels.EvneRa.Common

    Partial Public Class Slope_DEF

        Partial Public Class FullySpecified_Surface

'            <XmlIgnore()>
'            Public Selected As Boolean

'            <XmlArray("Points")>
'            <XmlArrayItem("P")>
'            Public pVertex() As SIMPLE_2D_POINT_D

            Public Sub AddOneSurface(ByVal points As List(Of Vector2d))

                ' Replaces any earlier vertex array with one sized exactly to the input; an empty
                ' list gives a zero-length array and nVertex 0, and a Nothing list throws on
                ' points.Count.
                ReDim pVertex(points.Count - 1)
                nVertex = points.Count

                ' Each Vector2d is copied coordinate by coordinate in list order, with the
                ' per-vertex SELECTED flag cleared; only the surface as a whole is marked selected
                ' afterwards.
                For j = 0 To points.Count - 1
                    Dim temp_Point As SIMPLE_2D_POINT_D

                    temp_Point.X = points(j).X
                    temp_Point.Y = points(j).Y
                    temp_Point.SELECTED = False

                    pVertex(j) = temp_Point
                Next j

                ' Adding a surface always leaves it selected, whatever its earlier state.
                Selected = True

            End Sub

        End Class

        ''' <summary>
        ''' Summary of either a 2D or a 3D slip surface in one shape: each parameterized constructor
        ''' stores its source in Slip2d or Slip3d and copies the shared result fields.
        ''' </summary>
        <Serializable()>
        Public Class UnifiedSlipDescriptor

            <XmlAttribute("Fs")>
            Public Fos As Single

            <XmlAttribute("Stat")>
            Public Status As SlipSurface_Status

            <XmlAttribute("V")>
            Public ValidFos As Boolean

            <XmlAttribute("M")>
            Public MethodIndex As METHOD_INDEX

            <XmlAttribute("I")>
            Public IterationIndex As Integer = 0

            ''' <summary>
            ''' The parameterized constructors set exactly one of these two references and leave the
            ''' other Nothing, so readers must check which one is present; the parameterless
            ''' constructor leaves both Nothing.
            ''' </summary>
            Public Slip3d As OneSlipSurface_3D = Nothing
            Public Slip2d As OneSlipSurface = Nothing

            ''' <summary>
            ''' Public parameterless constructor required by XmlSerializer; fields keep their
            ''' declared defaults.
            ''' </summary>
            Public Sub New()

            End Sub

            ''' <summary>
            ''' The copied values are taken once here, so later changes to the source surface's
            ''' factor of safety or status do not reach this descriptor.
            ''' </summary>
            Public Sub New(ByVal slip As OneSlipSurface_3D)
                Slip3d = slip
                Fos = slip.FactorOfSafety
                Status = slip.slipSurfaceStatus
                ValidFos = slip.ValidFOS
                MethodIndex = slip.MethodIndex
                IterationIndex = slip.IterationIndex
            End Sub

            Public Sub New(ByVal slip As OneSlipSurface)
                Slip2d = slip
                Fos = slip.FactorOfSafety
                Status = slip.slipSurfaceStatus
                ValidFos = slip.ValidFOS
                MethodIndex = slip.MethodIndex
                IterationIndex = slip.IterationIndex
            End Sub

        End Class

        ''' <summary>
        ''' One 2D slip surface with its results; scalars are saved as short XML attributes, while
        ''' the vertex arrays and the center point are saved through the string properties below.
        ''' </summary>
        <Serializable>
        Public Class OneSlipSurface

            <XmlAttribute("Stat")>
            Public slipSurfaceStatus As SlipSurface_Status
            <XmlAttribute("M")>
            Public MethodIndex As METHOD_INDEX
            <XmlAttribute("V")>
            Public ValidFOS As Boolean = False
            <XmlAttribute("Fs")>
            Public FactorOfSafety As Single = 0.0
            <XmlAttribute("Fs_Lowest")>
            Public FOS_Lowest As Single = 0.0
            <XmlAttribute("I")>
            Public IterationIndex As Integer = 0
            <XmlAttribute("D")>
            Public maxDepth As Single

            <XmlAttribute("CVis")>
            Public blnCircle As Boolean = False
            <XmlAttribute("Comp")>
            Public blnComposite As Boolean = False

            ''' <summary>
            ''' The four corner points have no XmlIgnore, so they serialize as child elements under
            ''' their field names.
            ''' </summary>
            Public leftUp As SIMPLE_2D_POINT_D
            Public leftLow As SIMPLE_2D_POINT_D
            Public rightUp As SIMPLE_2D_POINT_D
            Public rightLow As SIMPLE_2D_POINT_D

            <XmlAttribute("R")>
            Public SlipRadius As Double

            ''' <summary>
            ''' Kept out of direct serialization; XMLCenterPoints stores it as the "CP" element
            ''' instead.
            ''' </summary>
            <XmlIgnore()>
            Public centerPoint As SIMPLE_2D_POINT_D

            Public userComment As String = Nothing

            <XmlElement("CP")>
            Public Property XMLCenterPoints() As String
                Get
                    ' Writes "X Y" with each coordinate rounded to three decimals, e.g. a center
                    ' at (12.34567, -4.5) becomes "12.346 -4.5".
                    Return Math.Round(centerPoint.X, 3).ToString + " " + Math.Round(centerPoint.Y, 3).ToString
                End Get
                Set(ByVal value As String)
                    Dim strCenter() As String
                    ' Splits on single spaces, so the value needs at least two tokens; the
                    ' implicit string-to-number conversion uses the current culture, as the
                    ' getter's ToString does.
                    strCenter = Trim(value).Split(" ")
                    centerPoint.X = strCenter(0)
                    centerPoint.Y = strCenter(1)
                End Set
            End Property

            ''' <summary>
            ''' nVertex, not the array length, is the count of valid points, because the setter
            ''' below can leave unused slots at the end of pVertexSlipSurfacePoints.
            ''' </summary>
            <XmlAttribute("n")>
            Public nVertex As Integer
            <XmlIgnore()>
            Public pVertexSlipSurfacePoints() As SIMPLE_2D_POINT_D

            ''' <summary>
            ''' Encodes the vertices as text, ten points per line, each coordinate rounded to three
            ''' decimals and followed by a space; the setter rebuilds the array and nVertex from
            ''' that text.
            ''' </summary>
            <XmlElement("P")>
            Public Property XMLSlipSurfacePoints() As String
                Get

                    ' With no vertices the element is written empty, and the setter treats empty
                    ' text as nothing to load.
                    If nVertex <= 0 Then
                        Return ""
                    End If

                    ' The capacity is only an initial sizing hint; the builder grows as needed.
                    Dim sb As New Text.StringBuilder(nVertex * 2 + CInt(nVertex / 10) + 1)

                    ' The outer loop walks groups of ten, and the k < nVertex test stops the last
                    ' group at the real count, e.g. 23 vertices give lines of 10, 10 and 3 points.
                    For j = 0 To nVertex - 1 Step 10
                        For k = j To j + 9
                            If k < nVertex Then
                                sb.Append(Math.Round(pVertexSlipSurfacePoints(k).X, 3).ToString + " ")
                                sb.Append(Math.Round(pVertexSlipSurfacePoints(k).Y, 3).ToString + " ")
                            End If
                        Next
                        ' Every group, including the last, ends with a line break, so getter
                        ' output always contains at least one line feed.
                        sb.Append(Environment.NewLine)
                    Next j

                    Return sb.ToString

                End Get
                Set(ByVal value As String)

                    Dim pVertexString() As String
                    Dim coordinateString() As String
                    Dim p As SIMPLE_2D_POINT_D
                    Dim j As Integer, k As Integer

                    ' Nothing or blank text leaves the existing points and nVertex untouched.
                    If value Is Nothing OrElse Trim(value).Length = 0 Then Exit Property

                    ' This Trim removes only spaces, so a trailing line break survives and yields
                    ' an empty last piece; each piece still carries its carriage return, which the
                    ' per-line Trim below strips.
                    pVertexString = Trim(value).Split(vbLf)

                    ' Text with no line feed gives a single piece and is ignored, so one
                    ' unterminated line of points is not loaded; getter output always passes this
                    ' check.
                    If UBound(pVertexString) <= 0 Then Exit Property

                    ' The array gets ten slots per line feed, plus one: 23 points written as three
                    ' lines split into four pieces, UBound 3, giving 31 slots.
                    ReDim pVertexSlipSurfacePoints(UBound(pVertexString) * 10)
                    ' nVertex is reset and reused as the write position, so after the loop it
                    ' equals the number of points parsed.
                    nVertex = 0

                    For j = 0 To UBound(pVertexString)
                        If pVertexString(j).Length > 0 Then
                            ' Trimming drops the line's trailing space and carriage return before
                            ' splitting, so the tokens alternate X and Y; a line with fewer than
                            ' two tokens is skipped.
                            coordinateString = pVertexString(j).Trim.Split(" ")
                            If UBound(coordinateString) > 0 Then
                                ' Tokens are read in pairs, so each line must hold an even number
                                ' of them; an odd count makes coordinateString(k + 1) throw
                                ' IndexOutOfRangeException.
                                For k = 0 To UBound(coordinateString) Step 2
                                    p.X = coordinateString(k)
                                    p.Y = coordinateString(k + 1)
                                    pVertexSlipSurfacePoints(nVertex) = p
                                    nVertex += 1
                                Next k
                            End If
                        End If
                    Next j

                End Set
            End Property

            ''' <summary>
            ''' The same count-versus-length rule as nVertex applies here to the composite points.
            ''' </summary>
            <XmlAttribute("nc")>
            Public nVertexComp As Integer
            <XmlIgnore()>
            Public pVertexCompPoints() As SIMPLE_2D_POINT_D

            ''' <summary>
            ''' Same text layout and parsing as XMLSlipSurfacePoints, applied to pVertexCompPoints
            ''' and nVertexComp under the "cP" element.
            ''' </summary>
            <XmlElement("cP")>
            Public Property XMLCompositePoints() As String
                Get
                    If nVertexComp <= 0 Then
                        Return ""
                    End If

                    Dim sb As New Text.StringBuilder(nVertexComp * 2 + CInt(nVertexComp / 10) + 1)

                    For j = 0 To nVertexComp - 1 Step 10
                        For k = j To j + 9
                            If k < nVertexComp Then
                                sb.Append(Math.Round(pVertexCompPoints(k).X, 3).ToString + " ")
                                sb.Append(Math.Round(pVertexCompPoints(k).Y, 3).ToString + " ")
                            End If
                        Next
                        sb.Append(Environment.NewLine)
                    Next j

                    Return sb.ToString
                End Get
                Set(ByVal value As String)

                    Dim pVertexString() As String
                    Dim coordinateString() As String
                    Dim p As SIMPLE_2D_POINT_D
                    Dim j As Integer, k As Integer

                    If value Is Nothing OrElse Trim(value).Length = 0 Then Exit Property

                    pVertexString = Trim(value).Split(vbLf)

                    If UBound(pVertexString) <= 0 Then Exit Property

                    ReDim pVertexCompPoints(UBound(pVertexString) * 10)
                    nVertexComp = 0

                    For j = 0 To UBound(pVertexString)
                        If pVertexString(j).Length > 0 Then
                            coordinateString = pVertexString(j).Trim.Split(" ")
                            If UBound(coordinateString) > 0 Then
                                For k = 0 To UBound(coordinateString) Step 2
                                    p.X = coordinateString(k)
                                    p.Y = coordinateString(k + 1)
                                    pVertexCompPoints(nVertexComp) = p
                                    nVertexComp += 1
                                Next k
                            End If
                        End If
                    Next j
                End Set
            End Property

            ''' <summary>
            ''' Applies RoundToGeoDec to the scalar results and to the corner and center points;
            ''' FOS_Lowest and both vertex arrays are not passed through it.
            ''' </summary>
            Sub Round()

                FactorOfSafety.RoundToGeoDec()
                maxDepth.RoundToGeoDec()
                leftUp.RoundToGeoDec()
                leftLow.RoundToGeoDec()
                rightUp.RoundToGeoDec()
                rightLow.RoundToGeoDec()
                SlipRadius.RoundToGeoDec()
                centerPoint.RoundToGeoDec()

            End Sub

            Public Function SlipStatusString() As String

                ' Maps the stored status to a display label.
                Select Case slipSurfaceStatus

                    Case SlipSurface_Status.VALID_FOS
                        Return "Valid"

                    Case SlipSurface_Status.NON_VALID_MASS
                        Return "Invalid"

                    Case SlipSurface_Status.NON_CONVERGED
                        Return "Failed to converge"

                    ' Any status value without its own case reads as "Unknown".
                    Case Else
                        Return "Unknown"

                End Select

            End Function

        End Class

        ''' <summary>
        ''' Settings for probability and sensitivity runs; the initializers below apply to a new
        ''' instance and stay in place when XML omits a field.
        ''' </summary>
        <Serializable()>
        Public Class ProbabilityANDSensitivitySettings
            '' sensitivity two-way
            Public blnSensitivityTwoway As Boolean = False
            Public IncrementsHalf As Integer = 3

            ''' <summary>
            ''' A new instance defaults to Monte Carlo sampling with 1000 samples and seed 500.
            ''' </summary>
            Public SampleMethodIndex As PROBABILITY_SAMPLE_METHOD = PROBABILITY_SAMPLE_METHOD.Monte_Carlo
            Public NumberOFSamples As Integer = 1000
            Public iSeed As Integer = 500
            ''' <summary>
            ''' Not initialized here, so it stays Nothing until assigned or read from XML.
            ''' </summary>
            Public lstProbCorrelated As List(Of CorrelatedSet)
            Public CSSLocation As CRITICAL_SLIPSURFACE_LOCATION = CRITICAL_SLIPSURFACE_LOCATION.Fixed
            <XmlIgnore()>
            Public blnUnitWeightIncluded_Probability As Boolean = False

            ''' <summary>
            ''' ArrayList is untyped; the XmlArrayItem type tells XmlSerializer to write each entry
            ''' as an "SP" SensitivityParameter element, and entries of any other type would fail to
            ''' serialize.
            ''' </summary>
            <XmlArray("SensitivityP")>
            <XmlArrayItem("SP", GetType(SensitivityParameter))>
            Public SensitivityParametersList As ArrayList

            ''' <summary>
            ''' Same arrangement for two-way pairs as "TP" items; both lists start as Nothing.
            ''' </summary>
            <XmlArray("TwoWayP")>
            <XmlArrayItem("TP", GetType(TWOWAY_PAIR))>
            Public TwoWayPairList As ArrayList
            ''' <summary>
            ''' Runtime-only, not written to XML.
            ''' </summary>
            <XmlIgnore()>
            Public TwoWayIndex As Integer '' used in PROBABILITY & SENSITIVITY

            ''' <summary>
            ''' Upper bound 2, so the array holds three flags, indexed 0 to 2.
            ''' </summary>
            Public blnGlobalIncluded(2) As Boolean

        End Class

        <Serializable()>
        Public Class SensitivityParameter

            Public SensitivityType As SENSITIVITY_TYPE
            Public SoilInfoIndex As Integer
            Public SoilIndex As Integer
            Public PropertyIndex As Integer
            Public vMin As Double
            Public vMax As Double

            ''' <summary>
            ''' Parameterless constructor kept for XmlSerializer.
            ''' </summary>
            Public Sub New()
            End Sub

        End Class

        <Serializable()>
        Public Class Prob_Key
            Public Index As Integer

            ''' <summary>
            ''' Each of the four category fields starts at NONE, so a new key selects nothing until
            ''' one is set.
            ''' </summary>
            Public PROB_SOIL As PROBABILITY_INDEX = PROBABILITY_INDEX.NONE
            Public PROB_SUPPORT As PROBABILITY_INDEX_SUPPORT = PROBABILITY_INDEX_SUPPORT.NONE
            Public PROB_OTHERS As PROBABILITY_INDEX_NO_SOIL = PROBABILITY_INDEX_NO_SOIL.NONE
            Public PROB_SVFLUX As PROBABILITY_INDEX_SVFLUX = PROBABILITY_INDEX_SVFLUX.NONE
        End Class

        <Serializable()>
        Public Class ProbabilityParameters

            Public include As Boolean
            ''' <summary>
            ''' A new instance uses monte_carlo unless a caller or the XML sets another method.
            ''' </summary>
            Public method As VariablesStageable.DISTRIBUTION_METHOD = VariablesStageable.DISTRIBUTION_METHOD.monte_carlo
            Public start As Double
            Public increment As Double
            ''' <summary>
            ''' End is a VB keyword, so the field name is bracketed; XML uses the plain name "end".
            ''' </summary>
            Public [end] As Double
            Public mean As Double
            Public SDeviation As Double
            Public seed As Double
            Public argA As Double
            Public argB As Double
            Public argC As Double
            Public RelMin As Double
            Public RelMax As Double

            ''' <summary>
            ''' Runtime-only lists: RandomValueList starts empty, while IndexListAfter starts as
            ''' Nothing.
            ''' </summary>
            <XmlIgnore()>
            Public IndexListAfter As List(Of Integer)
            <XmlIgnore()>
            Public RandomValueList As New List(Of Double)

            ''' <summary>
            ''' Always created, so it is never Nothing on a new instance and serializes as a nested
            ''' element.
            ''' </summary>
            Public ParaPEM As New ProbabilityParameters_PEM

        End Class

        <Serializable()>
        Public Class Probability_Spatial_Distance
            Public Length As Double
            Public XofStart As Double
            Public XofEnd As Double
            Public Correlation As Double

            ''' <summary>
            ''' XmlSerializer cannot write multidimensional arrays, so both 2D arrays are excluded
            ''' and are not saved with the rest of the object.
            ''' </summary>
            <XmlIgnore()>
            Public LatinIndexAfter(,) As Integer
            <XmlIgnore()>
            Public Probability_Parameters(,) As Double
        End Class

        <Serializable()>
        Public Class ProbabilityParameters_BackEnd
            Public SoilName As String
            Public SoilIndex As Integer

            ''' <summary>
            ''' The Boolean array is written as "E" items under "Parameters_E", and the parameter
            ''' array as "V" items under "Parameters_V".
            ''' </summary>
            <XmlArray("Parameters_E")>
            <XmlArrayItem("E", GetType(Boolean))>
            Public blnProbabilityPropertyChecked() As Boolean

            <XmlArray("Parameters_V")>
            <XmlArrayItem("V", GetType(ProbabilityParameters))>
            Public ProbabilityParameters() As ProbabilityParameters
        End Class

        <Serializable()>
        Public Class Sensitivity_Results
            Public MethodIndex As METHOD_INDEX

            Public SensitivityType As SENSITIVITY_TYPE
            Public SoilName As String
            Public PropertyName As String
            Public meanValue As Double

            ''' <summary>
            ''' All four lists are created on construction, so results can be appended without a
            ''' null check.
            ''' </summary>
            <XmlArray("Parameter_List")>
            <XmlArrayItem("P", GetType(Double))>
            Public ParamList As New List(Of Double)

            <XmlArray("FoS_List")>
            <XmlArrayItem("F", GetType(Double))>
            Public FoSList As New List(Of Double)

            <XmlArray("Surface_List")>
            <XmlArrayItem("S", GetType(OneSlipSurface))>
            Public CriticalSlipSurfaceList As New List(Of OneSlipSurface)

            <XmlArray("Surface_List_3D")>
            <XmlArrayItem("S3D", GetType(OneSlipSurface_3D))>
            Public CriticalSlipSurfaceList3D As New List(Of OneSlipSurface_3D)
        End Class

        <Serializable()>
        Public Class Sensitivity_TwoWay_Results
            Public MethodIndex As METHOD_INDEX

            Public SensitivityType1 As SENSITIVITY_TYPE
            Public SoilName1 As String
            Public PropertyName1 As String
            Public SensitivityType2 As SENSITIVITY_TYPE
            Public SoilName2 As String
            Public PropertyName2 As String

            <XmlArray("Parameter_List_1")>
            <XmlArrayItem("P", GetType(Double))>
            Public Param1() As Double

            <XmlArray("Parameter_List_2")>
            <XmlArrayItem("P", GetType(Double))>
            Public Param2() As Double

            ''' <summary>
            ''' XmlSerializer cannot write a 2D array, so the grid is excluded here and carried by
            ''' XMLFoS below.
            ''' </summary>
            <XmlIgnore()>
            Public FoS(,) As Double

            Public Sub New()

            End Sub

            ''' <summary>
            ''' nPara is a count: nPara = 4 gives Param1 and Param2 four entries each and a 4 by 4
            ''' FoS grid.
            ''' </summary>
            Public Sub New(ByVal nPara As Integer)
                ReDim Param1(nPara - 1), Param2(nPara - 1), FoS(nPara - 1, nPara - 1)
            End Sub

            ''' <summary>
            ''' Flattens FoS into a 1D array that XmlSerializer can write: the cells row by row,
            ''' then one zero slot, then the second and first upper bounds as the last two entries.
            ''' </summary>
            <XmlArray("FoS")>
            <XmlArrayItem("F")>
            Public Property XMLFoS() As Double()
                Get
                    If FoS IsNot Nothing Then
                        ' The length is cells plus three; a 4 by 4 grid gives 19 values, where 0
                        ' to 15 hold data, 16 stays 0, and 17 and 18 both hold 3.
                        Dim lt(((UBound(FoS, 1) + 1) * (UBound(FoS, 2) + 1) + 2)) As Double
                        For i = 0 To UBound(FoS, 1)
                            For j = 0 To UBound(FoS, 2)
                                ' Row-major position: cell (i, j) goes to i * columns + j, so (1,
                                ' 2) in a 4-column grid lands at 6.
                                lt(i * (UBound(FoS, 2) + 1) + j) = FoS(i, j)
                            Next
                        Next
                        ' The upper bounds are stored as Doubles and read back with CInt by the
                        ' setter.
                        lt(UBound(lt)) = UBound(FoS, 1)
                        lt(UBound(lt) - 1) = UBound(FoS, 2)
                        Return lt
                    Else
                        Return Nothing
                    End If
                End Get
                Set(value As Double())
                    ' Rejects a missing array or one too short to hold the two trailing bounds.
                    If value Is Nothing OrElse value.Length < 2 Then
                        Throw New ArgumentException("Invalid array data.")
                    End If
                    Dim M As Integer = CInt(value(UBound(value)))
                    Dim N As Integer = CInt(value(UBound(value) - 1))
                    ' Long arithmetic keeps the product from overflowing Integer; the cells must
                    ' fit ahead of the two bound entries, e.g. bounds 3 and 3 need 16 cells and a
                    ' length of at least 18.
                    If M < 0 OrElse N < 0 OrElse (CLng(M) + 1) * (CLng(N) + 1) > CLng(value.Length) - 2 Then
                        Throw New ArgumentException("Invalid array dimensions.")
                    End If
                    ' Replaces any existing grid, including one sized by the constructor.
                    ReDim FoS(M, N)
                    For i = 0 To M
                        For j = 0 To N
                            ' Mirrors the getter's row-major layout; the zero slot before the
                            ' bounds is never read.
                            FoS(i, j) = value(i * (N + 1) + j)
                        Next
                    Next
                End Set
            End Property
        End Class

        <Serializable()>
        Public Class Probability_Results_FOS

            Public mean() As Double
            Public SD() As Double
            Public PF() As Double

            ''' <summary>
            ''' Method indices are written as Integer "M" items.
            ''' </summary>
            <XmlArray("Method_Index")>
            <XmlArrayItem("M", GetType(Integer))>
            Public MethodIndexList As New ArrayList
            <XmlIgnore()>
            Public FoS(,) As Double

            ''' <summary>
            ''' Same flattened layout and checks as Sensitivity_TwoWay_Results.XMLFoS, applied to
            ''' this FoS grid.
            ''' </summary>
            <XmlArray("FoS")>
            <XmlArrayItem("F")>
            Public Property XMLFoS() As Double()
                Get
                    If FoS IsNot Nothing Then
                        Dim lt(((UBound(FoS, 1) + 1) * (UBound(FoS, 2) + 1) + 2)) As Double
                        For i = 0 To UBound(FoS, 1)
                            For j = 0 To UBound(FoS, 2)
                                lt(i * (UBound(FoS, 2) + 1) + j) = FoS(i, j)
                            Next
                        Next
                        lt(UBound(lt)) = UBound(FoS, 1)
                        lt(UBound(lt) - 1) = UBound(FoS, 2)
                        Return lt
                    Else
                        Return Nothing
                    End If
                End Get
                Set(value As Double())
                    If value Is Nothing OrElse value.Length < 2 Then
                        Throw New ArgumentException("Invalid array data.")
                    End If
                    Dim M As Integer = CInt(value(UBound(value)))
                    Dim N As Integer = CInt(value(UBound(value) - 1))
                    If M < 0 OrElse N < 0 OrElse (CLng(M) + 1) * (CLng(N) + 1) > CLng(value.Length) - 2 Then
                        Throw New ArgumentException("Invalid array dimensions.")
                    End If
                    ReDim FoS(M, N)
                    For i = 0 To M
                        For j = 0 To N
                            FoS(i, j) = value(i * (N + 1) + j)
                        Next
                    Next
                End Set
            End Property

        End Class

        <Serializable()>
        Public Class ProbabilityParameters_PEM
            Public rx1 As Double
            Public rx2 As Double
            Public keziPlus As Double
            Public keziMinus As Double
            Public roPlus As Double
            Public roMinus As Double

            Public PropertyPlus As Double
            Public PropertyMinus As Double

            Public FoSIndex_Plus As Integer
        End Class

        <Serializable()>
        Public Class ProbabilityResults_PEM
            <XmlArray("Method_Index_PEM")>
            <XmlArrayItem("M", GetType(Integer))>
            Public MethodIndexList As New ArrayList
            Public BaseCaseTornad As PEM_BaseTornadoDiagram
            Public DeterministicEventTornado As PEM_ProbabilicTornadoDiagram
            Public ProbabilisticTornado As PEM_ProbabilicTornadoDiagram

            ''' <summary>
            ''' Replaces all three diagrams with new zero-filled ones, discarding earlier results;
            ''' both arguments are passed on as upper bounds.
            ''' </summary>
            Public Sub RedimArray(ByVal nMethod As Integer, ByVal nParameter As Integer)
                BaseCaseTornad = New PEM_BaseTornadoDiagram(nMethod, nParameter)
                DeterministicEventTornado = New PEM_ProbabilicTornadoDiagram(nMethod, nParameter)
                ProbabilisticTornado = New PEM_ProbabilicTornadoDiagram(nMethod, nParameter)

            End Sub

        End Class

        <Serializable()>
        Partial Public Class PEM_BaseTornadoDiagram
            ''' <summary>
            ''' BaseCaseFoS is one-dimensional and serializes directly; the 2D arrays below are
            ''' XmlIgnore and need flattening properties.
            ''' </summary>
            Public BaseCaseFoS() As Double
            <XmlIgnore()>
            Public BaseCase(,) As Double
            <XmlIgnore()>
            Public xMinus(,) As Double
            <XmlIgnore()>
            Public xPlus(,) As Double
            <XmlIgnore()>
            Public FsMinus(,) As Double
            <XmlIgnore()>
            Public FsPlus(,) As Double

            ''' <summary>
            ''' For XmlSerializer; all arrays stay Nothing until set.
            ''' </summary>
            Public Sub New()

            End Sub
            ''' <summary>
            ''' The arguments are upper bounds, unlike the count taken by
            ''' Sensitivity_TwoWay_Results: nMethod 2 and nParameter 5 give BaseCaseFoS three
            ''' entries and each grid 3 by 6.
            ''' </summary>
            Public Sub New(ByVal nMethod As Integer, ByVal nParameter As Integer)
                ReDim BaseCaseFoS(nMethod)
                ReDim BaseCase(nMethod, nParameter)
                ReDim xMinus(nMethod, nParameter)
                ReDim xPlus(nMethod, nParameter)
                ReDim FsPlus(nMethod, nParameter)
                ReDim FsMinus(nMethod, nParameter)
            End Sub

            ''' <summary>
            ''' Same flattened layout and checks as XMLFoS, applied to BaseCase as "B" items.
            ''' </summary>
            <XmlArray("BaseCase")>
            <XmlArrayItem("B")>
            Public Property XML_BaseCase() As Double()
                Get
                    If BaseCase IsNot Nothing Then
                        Dim lt(((UBound(BaseCase, 1) + 1) * (UBound(BaseCase, 2) + 1) + 2)) As Double
                        For i = 0 To UBound(BaseCase, 1)
                            For j = 0 To UBound(BaseCase, 2)
                                lt(i * (UBound(BaseCase, 2) + 1) + j) = BaseCase(i, j)
                            Next
                        Next
                        lt(UBound(lt)) = UBound(BaseCase, 1)
                        lt(UBound(lt) - 1) = UBound(BaseCase, 2)
                        Return lt
                    Else
                        Return Nothing
                    End If
                End Get
                Set(value As Double())
                    If value Is Nothing OrElse value.Length < 2 Then
                        Throw New ArgumentException("Invalid array data.")
                    End If
                    Dim M As Integer = CInt(value(UBound(value)))
                    Dim N As Integer = CInt(value(UBound(value) - 1))
                    If M < 0 OrElse N < 0 OrElse (CLng(M) + 1) * (CLng(N) + 1) > CLng(value.Length) - 2 Then
                        Throw New ArgumentException("Invalid array dimensions.")
                    End If
                    ReDim BaseCase(M, N)
                    For i = 0 To M
                        For j = 0 To N
                            BaseCase(i, j) = value(i * (N + 1) + j)
                        Next
                    Next
                End Set
            End Property

            ''' <summary>
            ''' Same flattened layout and checks, applied to xMinus as "x" items.
            ''' </summary>
            <XmlArray("xMinus")>
            <XmlArrayItem("x")>
            Public Property XML_xMinus() As Double()
                Get
                    If xMinus IsNot Nothing Then
                        Dim lt(((UBound(xMinus, 1) + 1) * (UBound(xMinus, 2) + 1) + 2)) As Double
                        For i = 0 To UBound(xMinus, 1)
                            For j = 0 To UBound(xMinus, 2)
                                lt(i * (UBound(xMinus, 2) + 1) + j) = xMinus(i, j)
                            Next
                        Next
                        lt(UBound(lt)) = UBound(xMinus, 1)
                        lt(UBound(lt) - 1) = UBound(xMinus, 2)
                        Return lt
                    Else
                        Return Nothing
                    End If
                End Get
                Set(value As Double())
                    If value Is Nothing OrElse value.Length < 2 Then
                        Throw New ArgumentException("Invalid array data.")
                    End If
                    Dim M As Integer = CInt(value(UBound(value)))
                    Dim N As Integer = CInt(value(UBound(value) - 1))
                    If M < 0 OrElse N < 0 OrElse (CLng(M) + 1) * (CLng(N) + 1) > CLng(value.Length) - 2 Then
                        Throw New ArgumentException("Invalid array dimensions.")
                    End If
                    ReDim xMinus(M, N)
                    For i = 0 To M
                        For j = 0 To N
                            xMinus(i, j) = value(i * (N + 1) + j)
                        Next
                    Next
                End Set
            End Property
        End Class

    End Class

End Namespace
