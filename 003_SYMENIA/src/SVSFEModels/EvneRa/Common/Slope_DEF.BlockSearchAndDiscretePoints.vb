' Holds the saved settings for block-search slip surfaces (a two-point line, a polyline, a
' four-corner block and a left/right grid with angle ranges), plus a set of discrete points with
' kriging, grid and contour settings. Each validate method clears the shared
' commonSettings.blnValid flag and sets it only when the geometry passes its tests. It can then
' warn through a message box, and it returns the same verdict. DiscretePoints keeps its data in
' XmlIgnore fields and exposes XML-facing wrapper properties that convert to and from serializable
' forms; the three XMLOld properties return Nothing and only accept input. Its stored min/max
' range and level count drive the inherited color map's contour levels, so the setters that change
' them rebuild those levels.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAUtilities.Geometry

Namespace SVSFEModels.EvneRa.Common
Partial Class Slope_DEF

#Region "Block Search"

    Partial Public Class BlockSearch_Line

        ''' <summary>
        ''' A line passes when at least one of p1 and p2 lies inside the model regions; only when
        ''' both tests fail does the GoTo skip setting the flag. The end points are reordered by X
        ''' whatever the verdict, so the stored line is modified even when it is rejected. With
        ''' blnMessage set, an invalid line also shows a warning.
        ''' </summary>
        Public Function ValidateLine(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal blnMessage As Boolean) As Boolean

            ' Starting false means the jump to skipTest leaves the line marked invalid.
            commonSettings.blnValid = False
            If SYMENIAUtilities.Geometry.PointInsideRegions(svDataSource.SystemType,
                                  svDataSource.RegionInfoList,
                                  p1.X, p1.Y, -1, -1, False, False) = False Then
                If SYMENIAUtilities.Geometry.PointInsideRegions(svDataSource.SystemType,
                                      svDataSource.RegionInfoList,
                                      p2.X, p2.Y, -1, -1, False, False) = False Then

                    GoTo skipTest
                End If
            End If
            commonSettings.blnValid = True
skipTest:
            ' The swap runs for valid and invalid lines alike: p1=(10,0), p2=(2,5) become
            ' p1=(2,5), p2=(10,0). Equal X values keep their order.
            If p1.X > p2.X Then
                Dim p As SIMPLE_2D_POINT_D = p2
                p2 = p1
                p1 = p
            End If
            If commonSettings.blnValid = False Then
                If blnMessage = True Then
                    MessageBox.Show("One of the two points must be inside the regions!", GlobalSettings.Language.Translate("TR_BlockSearch", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                Return False
            End If
            Return True

        End Function


    End Class

    ''' <summary>
    ''' Loops read only the first nVertex entries of pVertex, which is saved as a Points array of
    ''' Point items.
    ''' </summary>
    <Serializable()> Public Class BlockSearch_Polyline
        Public commonSettings As New Slope_DEF.BlockSearch_Common
        Public nVertex As Integer
        <XmlArray("Points"), XmlArrayItem("Point")>
        Public pVertex As SIMPLE_2D_POINT_D()
        Public leftPointSetting As BlockSearch_Polyline_Settings = BlockSearch_Polyline_Settings.ANY_SEGMENT
        Public rightPointSetting As BlockSearch_Polyline_Settings = BlockSearch_Polyline_Settings.ANY_SEGMENT
        Public nIncrement_Left As Integer = 5
        Public nIncrement_Right As Integer = 5

        ''' <summary>
        ''' The fixed vertex arrays are excluded from XML, so they are Nothing after loading until
        ''' code assigns them.
        ''' </summary>
        <XmlIgnore()>
        Public pVertexFixed_Left As SIMPLE_2D_POINT_D()

        <XmlIgnore()>
        Public pVertexFixed_Right As SIMPLE_2D_POINT_D()


        ''' <summary>
        ''' The polyline is valid when any vertex lies inside the regions and its X values strictly
        ''' increase once it has been oriented left to right. As a side effect, pVertex may be
        ''' reversed in place.
        ''' </summary>
        Public Function ValidatePolyLine(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal blnMessage As Boolean) As Boolean

            ' With nVertex at zero the loop never runs, so an empty polyline stays invalid.
            commonSettings.blnValid = False
            Dim i As Integer
            ' One vertex inside is enough, and Exit For stops at the first hit.
            For i = 0 To nVertex - 1
                If SYMENIAUtilities.Geometry.PointInsideRegions(svDataSource.SystemType,
                                      svDataSource.RegionInfoList,
                                      pVertex(i).X, pVertex(i).Y, -1, -1, False, False) = True Then

                    commonSettings.blnValid = True
                    Exit For
                End If
            Next i
            '  sort the points
            If nVertex >= 2 Then
                ' Only the two end points decide the orientation. X = 9, 4, 1 is reversed to 1, 4,
                ' 9 before the ordering check, while 1, 9, 4 is left as it is and then fails.
                If pVertex(0).X > pVertex(nVertex - 1).X Then
                    Array.Reverse(pVertex, 0, nVertex)
                End If
            End If
            'Check Polyline only has one point for each X...
            '  This point should also be between the points
            '  immediately before and after it...
            For i = 0 To nVertex - 1
                ' Every earlier X must be strictly smaller and every later X strictly larger. X =
                ' 0, 5, 3 fails at i = 1 because 3 <= 5, and a repeated X such as 2, 2 also fails.
                ' These checks only clear the flag, so they cannot undo a failed inside test.
                Dim xVal As Double = pVertex(i).X
                Dim j As Integer
                For j = 0 To i - 1
                    If pVertex(j).X >= xVal Then
                        commonSettings.blnValid = False
                        Exit For
                    End If
                Next j
                For j = i + 1 To nVertex - 1
                    If pVertex(j).X <= xVal Then
                        commonSettings.blnValid = False
                        Exit For
                    End If
                Next j
            Next i
            If commonSettings.blnValid = False Then
                If blnMessage = True Then
                    MessageBox.Show(
                        "One of the polyline points must be inside the regions and each x along the surface must have a unique y value!",
                        GlobalSettings.Language.Translate("TR_BlockSearch", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                Return False
            End If
            Return True
        End Function


    End Class

    ''' <summary>
    ''' pVertex is declared with upper bound 4, giving indices 0 to 4, while validation reads the
    ''' first four entries. Each validation also writes its verdict into commonSettings.
    ''' </summary>
    <Serializable()> Public Class BlockSearch_Block

        Public commonSettings As New Slope_DEF.BlockSearch_Common

        Public pVertex(4) As SIMPLE_2D_POINT_D

        Public TopLeft As New SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)
        Public BottomLeft As New SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)
        Public BottomRight As New SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)
        Public TopRight As New SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)

        Public nIncrement_X As Integer = 4
        Public nIncrement_Y As Integer = 4

        <XmlIgnore()>
        Public pVertexFixed As SIMPLE_2D_POINT_D()

        ''' <summary>
        ''' The block is valid when at least one of its first four corners lies inside the regions
        ''' and those four corners form a convex polygon.
        ''' </summary>
        Public Function ValidateBlock(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal blnMessage As Boolean) As Boolean

            commonSettings.blnValid = False

            Dim i As Integer
            ' Exit For stops at the first corner found inside a region.
            For i = 0 To 3
                If SYMENIAUtilities.Geometry.PointInsideRegions(svDataSource.SystemType,
                                      svDataSource.RegionInfoList,
                                      pVertex(i).X, pVertex(i).Y, -1, -1, False, False) = True Then
                    commonSettings.blnValid = True
                    Exit For
                End If
            Next i
            '  Also validate block as "Convex"
            If SYMENIAUtilities.Geometry.TestPolygonConvex(4, pVertex) <> POLYGON_TYPE.CONVEX Then
                commonSettings.blnValid = False
            End If
            If commonSettings.blnValid = False Then
                If blnMessage = True Then
                    MessageBox.Show("One of the block points must be inside the regions and the block must be convex!", GlobalSettings.Language.Translate("TR_BlockSearch", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                Return False
            End If
            Return True
        End Function

    End Class

    ''' <summary>
    ''' Only Show, the two grids and the angle settings are serialized. The vertex counts and arrays
    ''' below are XmlIgnore, so they are empty after loading.
    ''' </summary>
    <Serializable()> Public Class BlockSlipSurfaceGrid
        Public Show As Boolean
        Public LeftGrid As Slope_DEF.Grid
        Public RightGrid As Slope_DEF.Grid
        Public AngleLeftStart As Double
        Public AngleLeftEnd As Double
        Public AngleLeftNum As Integer
        Public AngleRightStart As Double
        Public AngleRightEnd As Double
        Public AngleRightNum As Integer

        <XmlIgnore()>
        Public nVertexPLeft As Integer
        <XmlIgnore()>
        Public nVertexPRight As Integer
        <XmlIgnore()>
        Public nVertexALeft As Integer
        <XmlIgnore()>
        Public nVertexARight As Integer
        <XmlIgnore()>
        Public pVertexPLeft() As SIMPLE_2D_POINT_D
        <XmlIgnore()>
        Public pVertexPRight() As SIMPLE_2D_POINT_D
        <XmlIgnore()>
        Public pVertexALeft As Double()
        <XmlIgnore()>
        Public pVertexARight As Double()

        ''' <summary>
        ''' The defaults give each side a single angle, with start equal to end and a count of 1:
        ''' 135 on the left and 45 on the right.
        ''' </summary>
        Public Sub New()
            Show = True
            LeftGrid = New Slope_DEF.Grid
            RightGrid = New Slope_DEF.Grid
            AngleLeftNum = 1
            AngleRightNum = 1
            AngleLeftStart = 135.0
            AngleLeftEnd = 135.0
            AngleRightStart = 45.0
            AngleRightEnd = 45.0
        End Sub
    End Class

#End Region

#Region "DiscretePoints"
    <Serializable()> Partial Public Class DiscretePoints
        Inherits SYMENIA.SYMENIABaseClass.SYMENIAContourSettings

        Public Const MAX_SPLINE_POINTS As Integer = 2500

        '  display parameters
        Public ShowPoints As Boolean = True
        Public pointSize As Integer = 4
        Public dblAlpha As Double = 1.0
        ''' <summary>
        ''' pointColor is XmlIgnore, so the color is saved and restored only through this string
        ''' form; setting it replaces pointColor.
        ''' </summary>
        <XmlElement("C")>
        Public Property XmlDiscretePoints_Color As String
            Get
                Return SYMENIA.SYMENIAUtilities.SVSXMLHelper.SerializeColor(Me.pointColor)
            End Get
            Set(value As String)
                Me.pointColor = SYMENIA.SYMENIAUtilities.SVSXMLHelper.DeserializeColor(value)
            End Set
        End Property
        <XmlIgnore()>
        Public pointColor As Color = Color.Green
        ''' <summary>
        ''' nVertex is serialized on its own and is not updated by the point setters below.
        ''' InitializeMinMaxValues loops up to it over pVertex or pUw, so it must not exceed either
        ''' array's length.
        ''' </summary>
        Public nVertex As Integer
        ''' <summary>
        ''' The getter returns Nothing, so no Points element is written. A document that contains
        ''' one still loads into pVertex.
        ''' </summary>
        <XmlArray("Points"),
            XmlArrayItem("P")>
        Public Property XMLOldpVertex As SIMPLE_3D_POINT_D()
            Get
                Return Nothing
            End Get
            Set(value As SIMPLE_3D_POINT_D())
                Me.pVertex = value
            End Set
        End Property
        <XmlIgnore()>
        Public pVertex As SIMPLE_3D_POINT_D()

        ''' <summary>
        ''' Points are written under PointsN as Vec3 triples, so the SELECTED flag of each point is
        ''' not saved. Loading builds a fresh array from value.P.
        ''' </summary>
        <XmlElement("PointsN")>
        Public Property XMLpVertex As Points3
            Get
                If Me.pVertex Is Nothing Then
                    Return Nothing
                End If
                Return New Points3(Me.pVertex.Select(Function(p) New Vec3(p.X, p.Y, p.Z)).ToArray)
            End Get
            Set(value As Points3)
                Me.pVertex = value.P.Select(Function(p) New SIMPLE_3D_POINT_D(p.X, p.Y, p.Z)).ToArray
            End Set
        End Property

        '  The PWP Values at the selected points (only makes sense if surface is 3D)
        <XmlArray("pUw"), XmlArrayItem("float")>
        Public Property XMLOldpUw As Double()
            Get
                Return Nothing
            End Get
            Set(value As Double())
                ' Input-only, like XMLOldpVertex: the getter writes nothing, and a pUw array found
                ' in the document is stored directly.
                Me.pUw = value
            End Set
        End Property
        <XmlIgnore()>
        Public pUw As Double()

        ''' <summary>
        ''' pUw is saved wrapped in Points1 under Values, and a Nothing array is not written.
        ''' </summary>
        <XmlElement("Values")>
        Public Property XMLpUw() As Points1
            Get
                If Me.pUw Is Nothing Then
                    Return Nothing
                End If
                Return New Points1(Me.pUw)
            End Get
            Set(value As Points1)
                Me.pUw = value.V
            End Set
        End Property

        ' GRID
        Public InterpolationMethod As GeneralDEF.GRID_INTERPOLATION_METHOD = GeneralDEF.GRID_INTERPOLATION_METHOD.KRIGGING_2
        Public kNumberOfPoints As Integer = 6
        Public kPointRadius As Double = 1.0
        Public RadiusElevScale As Double = 1.0
        Public kPointSelection As GeneralDEF.KRIGGING_POINT_SELECTION = GeneralDEF.KRIGGING_POINT_SELECTION.NEAREST_N
        Public DriftType As GeneralDEF.KRIGGING_DRIFT = GeneralDEF.KRIGGING_DRIFT.NO_DRIFT
        Public Variogram As GeneralDEF.KRIGGING_VARIOGRAM = GeneralDEF.KRIGGING_VARIOGRAM.SPHERICAL
        Public Range As Double = 0.3
        Public ZeroValue As Double = 0.0
        Public Sill As Double = 1.0
        Public PowerSlope As Double = 1.0
        Public PowerExponent As Double = 1.0

        Public gridX As Integer = 30
        Public gridY As Integer = 30
        Public gridZ As Integer = 30
        Public xMin As Double
        Public yMin As Double
        Public zMin As Double
        Public xMax As Double
        Public yMax As Double
        Public zMax As Double
        ''' <summary>
        ''' The range starts inverted (min above max) until SetRange, XMLMinMaxValues or
        ''' InitializeMinMaxValues assigns it.
        ''' </summary>
        Private _maxValue As Double = Double.MinValue
        Private _minValue As Double = Double.MaxValue
        Private _numLevels As Integer = 10
        ''' <summary>
        ''' _digits starts at -1, and InitializeMinMaxValues and the Digits property hand it to the
        ''' color map.
        ''' </summary>
        Private _digits As Integer = -1
        <XmlIgnore()>
        Public MeshPointValues As List(Of Double)
        <XmlIgnore()>
        Public MeshCoordinates As Polygon2d

        ''' <summary>
        ''' This initializer runs after gridX, gridY and gridZ, which are declared earlier, have
        ''' their defaults, so a new instance starts with a 30x30x30 array. Changing the sizes later
        ''' does not resize it.
        ''' </summary>
        <XmlIgnore()>
        Public gridPointValues_3D As Double(,,) = New Double(Me.gridX - 1, Me.gridY - 1, Me.gridZ - 1) {}
        Public ShowContour As Boolean = False
        <XmlIgnore()>
        Public calculatedLines As New ContourLinesd
        <XmlIgnore()>
        Public calculatedFill As New ContourFilld


        ''' <summary>
        ''' The value range comes from the point Z coordinates for 2D systems and from pUw for 3D
        ''' systems. It then goes through MakeNiceContourSettings together with the level count and
        ''' digits before being stored.
        ''' </summary>
        Public Sub InitializeMinMaxValues(ByVal systemType As GeneralDEF.SYSTEM_TYPE)

            ' When nVertex is zero neither loop runs, so mind stays Double.MaxValue and maxd stays
            ' Double.MinValue when they are passed on.
            Dim mind As Double = Double.MaxValue
            Dim maxd As Double = Double.MinValue

            Dim nn As Integer
            If systemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                For nn = 0 To Me.nVertex - 1
                    If Me.pVertex(nn).Z < mind Then
                        mind = Me.pVertex(nn).Z
                    End If
                    If Me.pVertex(nn).Z > maxd Then maxd = Me.pVertex(nn).Z
                Next
            Else
                For nn = 0 To Me.nVertex - 1
                    If Me.pUw(nn) < mind Then
                        mind = Me.pUw(nn)
                    End If
                    If Me.pUw(nn) > maxd Then maxd = Me.pUw(nn)
                Next
            End If
            MakeNiceContourSettings(mind, maxd, Me._numLevels, mind, maxd, Me._numLevels, Me._digits)
            ' SetRange stores the range and rebuilds evenly spaced levels. The helper is called
            ' again next, and the digit count is then pushed to the color map.
            SetRange(mind, maxd)
            Me.TemporarySetColorMapContourLevelsHelper()
            Me.GetColorMap.Digits = Me._digits

        End Sub

        ''' <summary>
        ''' The base constructor runs first, and then the inherited custom min/max bounding colors
        ''' are switched off.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.CustomMinBoundingColor = False
            Me.CustomMaxBoundingColor = False
        End Sub


        ''' <summary>
        ''' A blank instance is filled through MemberCopy, so any member MemberCopy skips keeps its
        ''' default in the clone.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Dim p As New Slope_DEF.DiscretePoints
            p.MemberCopy(Me)
            Return p
        End Function

        Public Overrides Sub MemberCopy(ByVal obj As Object)
            ' The guard is needed because the arrays and lists below are set to Nothing before the
            ' source is read; copying onto itself would wipe them.
            If Object.ReferenceEquals(Me, obj) Then Return

            ' Base members are copied first. The implicit conversion then requires obj to be a
            ' DiscretePoints.
            MyBase.MemberCopy(obj)
            Dim p As Slope_DEF.DiscretePoints = obj

            ' display stuff
            Me.ShowPoints = p.ShowPoints
            Me.pointSize = p.pointSize
            Me.dblAlpha = p.dblAlpha
            Me.pointColor = p.pointColor
            ' nVertex is copied as a number, while the new array takes its size from the source
            ' array's length.
            Me.nVertex = p.nVertex
            Me.pVertex = Nothing
            If p.pVertex IsNot Nothing Then
                ' A new array is allocated so the two instances do not share the point array, and
                ' SELECTED, X, Y and Z are copied for each element.
                ReDim Me.pVertex(p.pVertex.Length - 1)
                For i As Integer = 0 To p.pVertex.Length - 1
                    Me.pVertex(i).SELECTED = p.pVertex(i).SELECTED
                    Me.pVertex(i).X = p.pVertex(i).X
                    Me.pVertex(i).Y = p.pVertex(i).Y
                    Me.pVertex(i).Z = p.pVertex(i).Z
                Next
            End If

            ' PWPs
            Me.pUw = Nothing
            If p.pUw IsNot Nothing Then
                ' pUw likewise gets its own array, filled element by element.
                ReDim Me.pUw(p.pUw.Length - 1)
                For i As Integer = 0 To p.pUw.Length - 1
                    Me.pUw(i) = p.pUw(i)
                Next
            End If

            Me.InterpolationMethod = p.InterpolationMethod
            'grid
            Me.kNumberOfPoints = p.kNumberOfPoints
            Me.kPointRadius = p.kPointRadius
            Me.RadiusElevScale = p.RadiusElevScale
            Me.kPointSelection = p.kPointSelection
            Me.DriftType = p.DriftType
            Me.Variogram = p.Variogram
            Me.Range = p.Range
            Me.ZeroValue = p.ZeroValue
            Me.Sill = p.Sill
            Me.PowerSlope = p.PowerSlope
            Me.PowerExponent = p.PowerExponent
            Me.gridX = p.gridX
            Me.gridY = p.gridY
            Me.gridZ = p.gridZ
            Me.xMin = p.xMin
            Me.yMin = p.yMin
            Me.zMin = p.zMin
            Me.xMax = p.xMax
            Me.yMax = p.yMax
            Me.zMax = p.zMax

            ' These are assigned directly rather than through SetRange or the properties, so the
            ' level helper is not called here.
            Me._maxValue = p._maxValue
            Me._minValue = p._minValue
            Me._numLevels = p._numLevels
            Me._digits = p._digits

            Me.MeshPointValues = Nothing
            If p.MeshPointValues IsNot Nothing Then
                ' The new list holds the same values but is separate from the source list.
                Me.MeshPointValues = New List(Of Double)(p.MeshPointValues)
            End If
            Me.MeshCoordinates = Nothing
            If p.MeshCoordinates IsNot Nothing Then
                Me.MeshCoordinates = New Polygon2d(p.MeshCoordinates)
            End If

            Me.gridPointValues_3D = Nothing
            If p.gridPointValues_3D IsNot Nothing Then
                ' The copy is sized from the source array's own dimensions, not from gridX, gridY
                ' and gridZ.
                ReDim Me.gridPointValues_3D(p.gridPointValues_3D.GetLength(0) - 1,
                                             p.gridPointValues_3D.GetLength(1) - 1,
                                             p.gridPointValues_3D.GetLength(2) - 1)
                For i As Integer = 0 To p.gridPointValues_3D.GetLength(0) - 1
                    For j As Integer = 0 To p.gridPointValues_3D.GetLength(1) - 1
                        For k As Integer = 0 To p.gridPointValues_3D.GetLength(2) - 1
                            Me.gridPointValues_3D(i, j, k) = p.gridPointValues_3D(i, j, k)
                        Next
                    Next
                Next
            End If
            Me.ShowContour = p.ShowContour

        End Sub

        ''' <summary>
        ''' The range is written as one string, min first and then max. Reading goes through
        ''' SetRange, which rebuilds the levels; if parsing returns Nothing, the range is left
        ''' unchanged.
        ''' </summary>
        <XmlElement("MinMaxValues")>
        Public Property XMLMinMaxValues As String
            Get
                Return SYMENIA.CalroTec.Utilities.Conversion.Array1DToString({Me._minValue, Me._maxValue}, -1)
            End Get
            Set(value As String)
                Dim vals() As Double = SYMENIA.CalroTec.Utilities.Conversion.StringToArray1D_Double(value)
                If vals IsNot Nothing Then
                    Me.SetRange(vals(0), vals(1))
                End If
            End Set
        End Property


        <XmlIgnore()>
        Public ReadOnly Property maxValue As Double
            Get
                Return Me._maxValue
            End Get
        End Property
        <XmlIgnore()>
        Public ReadOnly Property minValue As Double
            Get
                Return Me._minValue
            End Get
        End Property


        ''' <summary>
        ''' Stores the range as given, with no check that the minimum is below the maximum, and
        ''' rebuilds the contour levels from it.
        ''' </summary>
        Public Sub SetRange(ByVal minimum As Double, ByVal maximum As Double)
            Me._maxValue = maximum
            Me._minValue = minimum
            Me.TemporarySetColorMapContourLevelsHelper()
        End Sub

        Public Property NumContourLevels() As Integer
            Get
                Return Me._numLevels
            End Get
            Set(value As Integer)
                ' Changing the level count rebuilds the contour levels straight away.
                Me._numLevels = value
                Me.TemporarySetColorMapContourLevelsHelper()
            End Set
        End Property

        Public Property Digits() As Integer
            Get
                Return Me._digits
            End Get
            Set(value As Integer)
                ' The stored value and the color map's Digits are kept equal.
                Me._digits = value
                Me.GetColorMap().Digits = value
            End Set
        End Property

        ''' <summary>
        ''' Input-only: the getter writes nothing. On load the array is resized to the current grid
        ''' sizes and filled with the same x-major flat index as GridPointVals3D.
        ''' </summary>
        <XmlArray("Grid_Points_Values_3D"), XmlArrayItem("V")>
        Public Property XMLOldGridPointValues3D As Double()
            Get
                Return Nothing
            End Get
            Set(value As Double())

                ReDim Me.gridPointValues_3D(Me.gridX - 1, Me.gridY - 1, Me.gridZ - 1)
                For x As Integer = 0 To Me.gridX - 1
                    For y As Integer = 0 To Me.gridY - 1
                        For z As Integer = 0 To Me.gridZ - 1
                            Me.gridPointValues_3D(x, y, z) = value(x * Me.gridY * Me.gridZ + y * Me.gridZ + z)
                        Next
                    Next
                Next

            End Set
        End Property

        <XmlElement("GridPointVals3D")>
        Public Property XMLGridPointValues3D As Points1
            Get
                ' A Nothing array is not written; otherwise the array is flattened into Points1
                ' with z varying fastest.
                If Me.gridPointValues_3D Is Nothing Then
                    Return Nothing
                End If
                ' The flat length is gridX*gridY*gridZ, which is 27000 with the default 30 per
                ' axis.
                Dim v As New Points1(Me.gridX * Me.gridY * Me.gridZ)
                For x As Integer = 0 To Me.gridX - 1
                    For y As Integer = 0 To Me.gridY - 1
                        For z As Integer = 0 To Me.gridZ - 1
                            v(x * Me.gridY * Me.gridZ + y * Me.gridZ + z) = Me.gridPointValues_3D(x, y, z)
                        Next
                    Next
                Next
                Return v
            End Get
            Set(value As Points1)
                ' Resizes the array to the current grid sizes, so gridX, gridY and gridZ
                ' must already hold the saved sizes. The
                ' flat index is x*gridY*gridZ + y*gridZ + z; with 30 per axis, cell (1, 2, 3) is
                ' 1*900 + 2*30 + 3 = 963.
                ReDim Me.gridPointValues_3D(Me.gridX - 1, Me.gridY - 1, Me.gridZ - 1)
                For x As Integer = 0 To Me.gridX - 1
                    For y As Integer = 0 To Me.gridY - 1
                        For z As Integer = 0 To Me.gridZ - 1
                            Me.gridPointValues_3D(x, y, z) = value(x * Me.gridY * Me.gridZ + y * Me.gridZ + z)
                        Next
                    Next
                Next
            End Set
        End Property

        ''' <summary>
        ''' Builds _numLevels evenly spaced levels from min to max inclusive. For min 0, max 10 and
        ''' 11 levels the step is 10/10 = 1. With one level, Math.Max avoids dividing by zero and
        ''' that level equals min; with zero levels the array is empty.
        ''' </summary>
        Private Sub TemporarySetColorMapContourLevelsHelper()
            Dim levs(_numLevels - 1) As Double
            For i = 0 To levs.Length - 1
                levs(i) = Me._minValue + (i * (Me._maxValue - Me._minValue) / Math.Max(levs.Length - 1, 1))
            Next
            Me.SetColorMapContourLevels(levs)
        End Sub

        ''' <summary>
        ''' Rebuilds MeshCoordinates from the model regions and gives each mesh point a value equal
        ''' to its own index.
        ''' </summary>
        Public Sub GenerateDiscretePointMesh(ByVal svDataSource As SYMENIAFrontEndModelSource)

            'get polygons to mesh
            Dim listOfPolygons As New List(Of OneRegion)

            ' DirectCast requires every entry to be a OneRegion, and regions without polygons are
            ' skipped.
            For Each region In svDataSource.RegionInfoList
                If (DirectCast(region, OneRegion).PolygonList.Count > 0) Then
                    listOfPolygons.Add(DirectCast(region, OneRegion))
                End If
            Next

            'make mesh of all regions with material properties attached
            Dim allGridPointsOldPolygon As New Polygon2d

            If listOfPolygons.Count > 0 Then
                ' Only the first polygon of each region enters the union. Each merged area is then
                ' meshed separately.
                For Each mergedRegion In SYMENIA.CalroTec.Algorithms.Clipper.Clipper2D.MakePolygonUnion(listOfPolygons.Select(Function(e) DirectCast(e.PolygonList(0), OneRegionPolygon).ToPolygon2d), True, True) 'This takes the union and then adds any internal polygons as holes. Necessary for material regions
                    Dim allGridPointsNewPolygon As New Polygon2d
                    SYMENIA.CalroTec.Algorithms.Polygons.PolygonToMesh(mergedRegion, allGridPointsNewPolygon)
                    ' The points from all merged areas are appended into one polygon.
                    allGridPointsOldPolygon.AddRange(allGridPointsNewPolygon)
                Next
            End If

            Me.MeshCoordinates = allGridPointsOldPolygon


            ' Each mesh point's value is its index, so three mesh points give 0, 1 and 2. With no
            ' usable regions, both the coordinates and the values end up empty.
            Dim allGridPointsMats As New List(Of Double)(allGridPointsOldPolygon.Count)

            For nMesh As Integer = 0 To Me.MeshCoordinates.Count - 1
                allGridPointsMats.Add(nMesh)
            Next nMesh

            MeshPointValues = allGridPointsMats

        End Sub
    End Class


#End Region

End Class
End Namespace
