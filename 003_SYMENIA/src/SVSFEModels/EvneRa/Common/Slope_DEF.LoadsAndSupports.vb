' Holds the load, support, search-limit and grid types that a slope model keeps as nested members
' of Slope_DEF, shaped for XML serialization. Fields marked XmlIgnore, such as selection flags,
' derived vertex arrays and edge indices, are not written, and XmlArray/XmlElement attributes fix
' the element names in saved files. Distributed loads and supports carry per-stage lists that
' their stageFactor methods read, holding the last entry for later stages; the distributed load
' also gives the step between consecutive factors. SUPPORT_PROPERTIES keeps one property object
' per support kind beside a supportType, plus probability parameters that are tested against
' Support_Probability_Included. Grid turns its four corners into point pairs, one pair per line
' segment, for drawing.
Imports System.Drawing
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSCAD.CADDEF
Imports SYMENIA.SVSCAD.CADSYMBOL
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SYMENIAUtilities.SVSXMLHelper

Namespace SVSFEModels.EvneRa.Common
Partial Public Class Slope_DEF

    Partial Public Class LineLoad

        Public blnCreatePWP As Boolean = False 'Add Define pressures' option: create the distribution of pore pressures by adjusting the nodal values in Finite Element mesh model below these lines
        ''' <summary>
        ''' Have_Prob_Parameters reports True only when this flag is set, whatever Prob holds.
        ''' </summary>
        Public blnSet As Boolean = False

        Public RegionID As Integer = -1 'region index that these lines on which are defined

        Public LoadAction As Eurocode7.LOAD_ACTION = Eurocode7.LOAD_ACTION.PERMANENT
        Public Orientation As LOAD_ORIENTATION = LOAD_ORIENTATION.Vertical

        Public blnStageIt As Boolean = False

        Public blnShowLabel As Boolean = True

        Public Show As Boolean = True

        ''' <summary>
        ''' Not written to XML, so a loaded line load always starts unselected.
        ''' </summary>
        <XmlIgnore()> Public Selected As Boolean = False

        Public LineStroke As LINE_STROKE = New LINE_STROKE

        Public LabelFontKey As Integer = 398

        ''' <summary>
        ''' Line loads default to a solid red stroke of weight 2, heavier than the weight 1 given to
        ''' distributed loads.
        ''' </summary>
        Public Sub New()
            LineStroke.LineStyle = SYMENIA_LINE_STYLE.SOLID
            LineStroke.LineColor = Color.Red
            LineStroke.LineWeight = 2
        End Sub

        ''' <summary>
        ''' True only when the load is set and its Prob exists with include on. A Nothing Prob gives
        ''' False rather than failing, because AndAlso stops before Prob.include is read.
        ''' </summary>
        Public Function Have_Prob_Parameters() As Boolean

            If Me.blnSet AndAlso Not Me.Prob Is Nothing AndAlso Me.Prob.include = True Then

                Return True

            End If

            Return False

        End Function


    End Class
    ''' <summary>
    ''' Load laid along a polyline, with start and end magnitudes, per-stage factors and optional
    ''' probability parameters for the start (Prob) and end (Prob_E).
    ''' </summary>
    <Serializable()> Public Class DistributedLoad

        Public loadID As Integer

        Public blnCreatePWP As Boolean = False
        Public blnSet As Boolean = False

        Public RegionID As Integer = -1 'region index that these lines on which are defined

        Public ActingPoint_S As SIMPLE_2D_POINT_D
        Public ActingPoint_E As SIMPLE_2D_POINT_D 'support point for finite element analysis

        ''' <summary>
        ''' Saved under Line_Ps with one P element per point, so renaming these XML names breaks
        ''' reading of existing files.
        ''' </summary>
        <XmlArray("Line_Ps"), XmlArrayItem("P", GetType(SIMPLE_2D_POINT_D))>
        Public LinesList As New List(Of SIMPLE_2D_POINT_D)

        ''' <summary>
        ''' Saved as Loads_Trapezoid with F items; the XML names are part of the file format.
        ''' </summary>
        <XmlArray("Loads_Trapezoid"), XmlArrayItem("F", GetType(Double))>
        Public LoadList As New List(Of Double)

        ''' <summary>
        ''' Saved as Edge_Angles with A items.
        ''' </summary>
        <XmlArray("Edge_Angles"), XmlArrayItem("A", GetType(Double))>
        Public BoundaryAngleList As New List(Of Double)

        Public LoadAction As Eurocode7.LOAD_ACTION = Eurocode7.LOAD_ACTION.PERMANENT
        Public MagnitudeOfSP As Double

        Public MagnitudeOfEP As Double

        ''' <summary>
        ''' Not saved, so it reads as 0 after loading until code assigns it again.
        ''' </summary>
        <XmlIgnore()>
        Public BoundaryEdgeIndex As Integer

        Public Orientation As LOAD_ORIENTATION = LOAD_ORIENTATION.Vertical
        Public Anglefrom As Double
        Public AngleBoundary As Double
        Public Omega As Double

        Public blnConstantChecked As Boolean = True
        Public totalHead As Double

        Public Prob As ProbabilityParameters 'probability stochastic parameters related to the line load
        ''' <summary>
        ''' Checked by Have_Prob_Parameters only when blnConstantChecked is False.
        ''' </summary>
        Public Prob_E As ProbabilityParameters

        Public blnStageIt As Boolean = False
        ''' <summary>
        ''' One entry per stage, indexed by stage number. stageFactor and stageFactorIncrement both
        ''' read it, and Nothing is handled by both.
        ''' </summary>
        Public StageFactors As List(Of Double)
        Public StageDynamicMultipliers As List(Of Integer)  'used to store staged dynamic multipliers for the line load

        ''' <summary>
        ''' Factor for a stage. A stage past the end of StageFactors keeps the last factor, so {0.5,
        ''' 1.0} at stage 3 gives 1.0. A missing or empty list, a negative index, or running as
        ''' EVNERA gives 1.0. blnStageIt is not checked here.
        ''' </summary>
        Public Function stageFactor(stageIndex As Integer) As Double

            If Not Me.StageFactors Is Nothing AndAlso Me.StageFactors.Count > 0 AndAlso stageIndex >= 0 AndAlso GlobalSettings.SoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
                If Me.StageFactors.Count > stageIndex Then
                    Return Me.StageFactors(stageIndex)
                Else
                    If Me.StageFactors.Count > 0 Then
                        Return Me.StageFactors(Me.StageFactors.Count - 1)
                    End If
                End If
            End If

            'Return the default factor 1
            Return 1.0

        End Function

        ''' <summary>
        ''' Part of the load to add at a stage, so that summing the increments of stages 0 to k
        ''' gives StageFactors(k). With StageFactors {0.5, 1.0} and staging on, stage 0 gives 0.5,
        ''' stage 1 gives 1.0 - 0.5 = 0.5, and stage 2 gives 0. Past the end it returns 0 rather
        ''' than holding the last value as stageFactor does, and it does not check the EVNERA
        ''' setting.
        ''' </summary>
        Public Function stageFactorIncrement(stageIndex As Integer) As Double
            ' An unstaged load is applied in full at stage 0 and adds nothing at later stages,
            ' since those fall through to the final 0.
            If (Not Me.blnStageIt) AndAlso stageIndex = 0 Then
                Return 1.0
            ElseIf Me.blnStageIt AndAlso Not Me.StageFactors Is Nothing AndAlso Me.StageFactors.Count > 0 AndAlso Me.StageFactors.Count > stageIndex Then
                If stageIndex = 0 Then
                    Return Me.StageFactors(stageIndex)
                Else
                    ' Difference from the previous stage, so a falling factor gives a negative
                    ' increment, e.g. {1.0, 0.6} gives -0.4 at stage 1.
                    Return (Me.StageFactors(stageIndex) - Me.StageFactors(stageIndex - 1))
                End If
            Else
                ' Reached for a staged load with no factors, for an index past the list, and for
                ' any stage above 0 of an unstaged load.
                Return 0
            End If
        End Function

        Public blnShowLabel As Boolean = True

        Public Show As Boolean = True

        <XmlIgnore()>
        Public Selected As Boolean = False

        Public LineStroke As LINE_STROKE = New LINE_STROKE
        Public LabelFontKey As Integer

        ''' <summary>
        ''' Default stroke is solid red of weight 1.
        ''' </summary>
        Public Sub New()
            LineStroke.LineStyle = SYMENIA_LINE_STYLE.SOLID
            LineStroke.LineColor = Color.Red
            LineStroke.LineWeight = 1
        End Sub

        ''' <summary>
        ''' True if the start parameters are included, or if blnConstantChecked is False and the end
        ''' parameters (Prob_E) are included; blnSet must be on in both cases. When neither holds,
        ''' the function falls off the end and VB returns the default False.
        ''' </summary>
        Public Function Have_Prob_Parameters() As Boolean

            If Me.blnSet AndAlso Not Me.Prob Is Nothing AndAlso Me.Prob.include = True Then

                Return True

            ElseIf Me.blnSet AndAlso Me.blnConstantChecked = False AndAlso Not Me.Prob_E Is Nothing AndAlso Me.Prob_E.include = True Then

                Return True

            End If

        End Function

    End Class
    ''' <summary>
    ''' Value type holding one force on a slice, given by its acting point, angle Omega and Amount.
    ''' </summary>
    <Serializable()> Public Structure SliceForceLoad

        Public actingPoint As SIMPLE_2D_POINT_D
        Public Omega, Amount As Double
        Public id As Integer

        ''' <summary>
        ''' Only id is set; the point, Omega and Amount keep their zero defaults until assigned.
        ''' </summary>
        Public Sub New(id As Integer)
            Me.id = id
        End Sub

    End Structure

    ''' <summary>
    ''' Value type pairing a point number with one double value.
    ''' </summary>
    <Serializable()> Public Structure POGHPoint

        Public pointNum As Integer
        Public value As Double

        Public Sub New(num As Integer, yy As Double)
            Me.pointNum = num
            Me.value = yy
        End Sub

    End Structure

    ''' <summary>
    ''' Line between two points that sets a range by its RangeType, with derived vertex arrays that
    ''' are not saved.
    ''' </summary>
    <Serializable()> Public Class EntryExitRangeLine

        Public RangeType As ENTRYEXIT_TYPE

        Public leftPoint As SIMPLE_2D_POINT_D
        Public rightPoint As SIMPLE_2D_POINT_D

        Public Scale As Double
        Public LineIncrement As Integer = 4

        ''' <summary>
        ''' Saved, while pVertex below is not, so after loading nVertex keeps its stored count but
        ''' pVertex is Nothing until it is filled again.
        ''' </summary>
        Public nVertex As Integer
        <XmlIgnore()>
        Public pVertex() As SIMPLE_2D_POINT_D

        <XmlIgnore()>
        Public cn As Integer
        <XmlIgnore()>
        Public cP() As SIMPLE_2D_POINT_D

        Public Show As Boolean = True
        <XmlIgnore()>
        Public Selected As Boolean = False

        Public LineTemplate As Integer = 398

        ''' <summary>
        ''' Parameterless constructor kept because XmlSerializer needs one to create the object when
        ''' reading.
        ''' </summary>
        Public Sub New()

        End Sub
        Public Sub New(lt As Integer)
            ' Both points start at Double.MinValue in X and Y, so with RangeType 0 the line is not
            ' valid until the points are placed (MinValue < MinValue is False).
            Me.leftPoint = New SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)
            Me.rightPoint = New SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)
            Me.LineTemplate = lt
        End Sub

        ''' <summary>
        ''' A nonzero RangeType is valid whatever the points are. With RangeType 0, the left X must
        ''' be strictly less than the right X: 2 and 5 pass, while 5 and 5 fail.
        ''' </summary>
        Public Function IsValid(slipSurfaceDirection As SLOPE_DIRECTION) As Boolean
            Return Me.RangeType <> 0 OrElse Me.leftPoint.X < Me.rightPoint.X
        End Function
    End Class
    ''' <summary>
    ''' Two-sided horizontal limit, given by upper and lower points at each side plus optional first
    ''' and second limit points.
    ''' </summary>
    <Serializable()> Public Class SlopeLimit
        Public Show As Boolean = True
        Public LineStroke As LINE_STROKE = New LINE_STROKE
        Public symbolSize As Integer = 15

        Public PtLeftUpper, PtLeftLower As SIMPLE_2D_POINT_D 'upper and lower points corresponding to minimum left X
        Public PtRightUpper, PtRightLower As SIMPLE_2D_POINT_D ' upper and lower points corresponding to maximum left X

        Public blnUseDefaults As Boolean = True
        Public firstPtL, firstPtR As SIMPLE_2D_POINT_D

        Public blnUseSecondLimit As Boolean = False 'user can input right extents by default (blnUseDefaults = False)  or two limits side (blnUserSecondLmit = True)
        Public SecondPtL, SecondPtR As SIMPLE_2D_POINT_D

        Public Selected As Boolean = False

        Public LimitID As Integer = -1

        Public Sub New()
            LineStroke.LineColor = Color.Blue
            LineStroke.LineWeight = 1
        End Sub


        ''' <summary>
        ''' Inclusive test against the lower points' X only. With PtLeftLower.X = 0 and
        ''' PtRightLower.X = 50, x = 50 passes and x = 50.1 fails; if the left X exceeds the right
        ''' X, no x passes.
        ''' </summary>
        Public Function IsValidX(x As Double) As Boolean
            Return (x >= Me.PtLeftLower.X AndAlso x <= Me.PtRightLower.X)
        End Function

    End Class
    ''' <summary>
    ''' Quadrilateral grid given by four corners and a number of divisions in each direction, drawn
    ''' as separate line segments.
    ''' </summary>
    <Serializable()> Public Class Grid
        Public TopLeft As SIMPLE_2D_POINT_D
        Public BottomLeft As SIMPLE_2D_POINT_D
        Public BottomRight As SIMPLE_2D_POINT_D
        Public TopRight As SIMPLE_2D_POINT_D
        ''' <summary>
        ''' Number of divisions between the edges; LineSegmentsFromGrid draws this many plus one
        ''' lines in each direction.
        ''' </summary>
        Public XIncreasement As Integer = 4
        Public YIncreasement As Integer = 4

        Public XIncrValue As Double
        Public YIncrValue As Double

        Public XIncrValue2 As Double
        Public YIncrValue2 As Double

        Public Show As Boolean = True
        <XmlIgnore()>
        Public Selected As Boolean = False
        Public LineStroke As LINE_STROKE = New LINE_STROKE

        Public Sub New()
            ' Corners start at Double.MinValue in both coordinates rather than at the origin.
            Me.TopLeft = New SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)
            Me.TopRight = New SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)
            Me.BottomLeft = New SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)
            Me.BottomRight = New SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)
            LineStroke.LineColor = Color.Gray
            LineStroke.LineWeight = 1
        End Sub

        ''' <summary>
        ''' Returns the grid lines as consecutive point pairs, each pair being the two ends of one
        ''' line. The corners need not form a rectangle, because each edge is divided on its own.
        ''' With XIncreasement = 4 and YIncreasement = 2 there are nX = 5 vertical and nY = 3
        ''' horizontal lines, so 16 points.
        ''' </summary>
        Public Function LineSegmentsFromGrid() As Polygon3d

            ' The floor of 2 always keeps the outer lines and keeps the divisors nX - 1 and nY - 1
            ' at least 1, so zero or negative increments give just the border and never divide by
            ' zero.
            Dim nX As Integer = Math.Max(2, Me.XIncreasement + 1)
            Dim nY As Integer = Math.Max(2, Me.YIncreasement + 1)

            ' Sized for the exact point count: two ends for each of the nX + nY lines.
            Dim p As Polygon2d = New Polygon2d(2 * nX + 2 * nY)

            ' Steps along the bottom and top edges, and along the left and right edges. With
            ' BottomLeft (0,0), BottomRight (10,0) and nX = 5, incX1 is (2.5, 0).
            Dim incX1 As Vector2d = (BottomRight.ToVector2d - BottomLeft.ToVector2d) / (nX - 1)
            Dim incX2 As Vector2d = (Me.TopRight.ToVector2d - Me.TopLeft.ToVector2d) / (nX - 1)
            Dim incY1 As Vector2d = (TopLeft.ToVector2d - BottomLeft.ToVector2d) / (nY - 1)
            Dim incY2 As Vector2d = (TopRight.ToVector2d - BottomRight.ToVector2d) / (nY - 1)

            ' Horizontal lines join matching points on the left and right edges, from bottom (YID
            ' = 0) to top.
            For YID = 0 To nY - 1
                p.Add(BottomLeft.ToVector2d + incY1 * YID)
                p.Add(BottomRight.ToVector2d + incY2 * YID)
            Next

            ' Vertical lines join matching points on the bottom and top edges, from left to right.
            For XID = 0 To nX - 1
                p.Add(Me.BottomLeft.ToVector2d + incX1 * XID)
                p.Add(Me.TopLeft.ToVector2d + incX2 * XID)
            Next

            Return p.ToPolygon3d
        End Function

        ''' <summary>
        ''' Border as four point pairs. Each corner appears twice because every pair stands alone as
        ''' a segment.
        ''' </summary>
        Public Function GetOutlineLineSegments() As Polygon3d
            Dim p As Polygon2d = New Polygon2d(8)
            p.Add(Me.TopLeft.ToVector2d)
            p.Add(Me.TopRight.ToVector2d)

            p.Add(Me.TopRight.ToVector2d)
            p.Add(Me.BottomRight.ToVector2d)

            p.Add(Me.BottomRight.ToVector2d)
            p.Add(Me.BottomLeft.ToVector2d)

            p.Add(Me.BottomLeft.ToVector2d)
            p.Add(Me.TopLeft.ToVector2d)

            Return p.ToPolygon3d
        End Function
    End Class

    ''' <summary>
    ''' One material entry with its own adhesion, friction angle and bond strength, listed in the
    ''' depending_materials of support property types.
    ''' </summary>
    <Serializable()> Public Class DEPENDING_MATERIAL

        Private material_index As Integer
        ''' <summary>
        ''' The XML element names here are spelled as they are stored; changing them would stop
        ''' existing files from loading these values.
        ''' </summary>
        <XmlElement("mterialIndex")>
        Public Property materialIndex() As Integer

            Get
                Return material_index
            End Get
            Set(ByVal value As Integer)
                material_index = value
            End Set

        End Property
        Private adhesion As Double
        <XmlElement("materialAdhesion")>
        Public Property materialAdhesion() As Double

            Get
                Return adhesion
            End Get
            Set(ByVal value As Double)
                adhesion = value
            End Set

        End Property
        Private friction_angle As Double
        <XmlElement("materialFrictionAngle")>
        Public Property materialFrictionAngle() As Double

            Get
                Return friction_angle
            End Get
            Set(ByVal value As Double)
                friction_angle = value
            End Set

        End Property

        Private bond_strength As Double
        <XmlElement("materialBondSrength")>
        Public Property materialBondStrength() As Double

            Get
                Return bond_strength
            End Get
            Set(ByVal value As Double)
                bond_strength = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' Each SUPPORT_PROPERTIES_* class holds the inputs for one support kind, and the field
    ''' initializers supply the defaults for a new support.
    ''' </summary>
    <Serializable()> Public Class SUPPORT_PROPERTIES_END_ANCHORED
        Public forceAppOption As FORCE_APPLICATION = FORCE_APPLICATION.ACTIVE
        Public spacing As Double = 1
        Public capacity As Double = 100

    End Class
    <Serializable()> Public Class SUPPORT_PROPERTIES_GEOTEXTILE

        Public forceAppOption As FORCE_APPLICATION = FORCE_APPLICATION.PASSIVE
        Public force_orientation As FORCE_ORIENTATION_OPTION = FORCE_ORIENTATION_OPTION.PARALLEL_TO_REINFORCEMENT
        ''' <summary>
        ''' Double.MinValue is the starting angle, since no user angle has been entered at creation.
        ''' </summary>
        Public angle As Double = Double.MinValue
        Public anchorage As ANCHORAGE = ANCHORAGE.SLOPE_FACE
        Public shearStrengthModel As SHEAR_LENGTH_MODEL = SHEAR_LENGTH_MODEL.LINEAR

        Public adhesion As Double = 1
        Public frictionAngle As Double = 40

        Public blnDependant As Boolean
        ''' <summary>
        ''' ArrayList is untyped, so the XmlArrayItem type tells XmlSerializer to read each
        ''' depending_material element back as DEPENDING_MATERIAL.
        ''' </summary>
        <XmlArray("depending_materials"), XmlArrayItem("depending_material", GetType(Slope_DEF.DEPENDING_MATERIAL))>
        Public depending_materials As New ArrayList
        Public stripCoverage As Double = 100
        Public tensileStrength As Double = 50

    End Class
    <Serializable()> Public Class SUPPORT_PROPERTIES_GROUTED_TIEBACK
        Public forceAppOption As FORCE_APPLICATION = FORCE_APPLICATION.ACTIVE
        Public spacing As Double = 1
        Public tensileCapacity As Double = 100
        Public plateCapacity As Double = 100

        Public bondStrength As Double = 100

        Public blnDependant As Boolean
        <XmlArray("depending_materials"), XmlArrayItem("depending_material", GetType(Slope_DEF.DEPENDING_MATERIAL))>
        Public depending_materials As New ArrayList
        ''' <summary>
        ''' With PERCENT_OF_LENGTH as the default option, percentOfLength is set (25) while
        ''' bondLength starts at Double.MinValue.
        ''' </summary>
        Public bondLengthOption As BOND_LENGTH = BOND_LENGTH.PERCENT_OF_LENGTH
        Public percentOfLength As Double = 25
        Public bondLength As Double = Double.MinValue

    End Class
    <Serializable()> Public Class SUPPORT_PROPERTIES_GROUTED_TIEBACK_WITH_FRICTION
        Public forceAppOption As FORCE_APPLICATION = FORCE_APPLICATION.ACTIVE
        Public spacing As Double = 1
        Public tensileCapacity As Double = 100
        Public plateCapacity As Double = 100

        Public adhesion As Double = 1
        Public frictionAngle As Double = 40

        Public blnDependant As Boolean
        <XmlArray("depending_materials"), XmlArrayItem("depending_material", GetType(Slope_DEF.DEPENDING_MATERIAL))>
        Public depending_materials As New ArrayList
        Public bondLengthOption As BOND_LENGTH = BOND_LENGTH.PERCENT_OF_LENGTH
        ''' <summary>
        ''' This kind's default percent is 50, against 25 for the plain grouted tieback.
        ''' </summary>
        Public percentOfLength As Double = 50
        Public bondLength As Double = Double.MinValue

        Public shearStrengthModel As SHEAR_LENGTH_MODEL = SHEAR_LENGTH_MODEL.LINEAR
        Public groutDiameter As Double = 0.5
    End Class
    <Serializable()> Public Class SUPPORT_PROPERTIES_MICRO_PILE
        Public forceAppOption As FORCE_APPLICATION = FORCE_APPLICATION.PASSIVE
        Public spacing As Double = 1
        Public pileShearStrength As Double = 100

        Public force_orientation As MICRO_PILE_FORCE_ORIENTATION = MICRO_PILE_FORCE_ORIENTATION.TANGENT_TO_SLIP_SURFACE
    End Class
    <Serializable()> Public Class SUPPORT_PROPERTIES_SOIL_NAIL
        Public forceAppOption As FORCE_APPLICATION = FORCE_APPLICATION.PASSIVE
        Public spacing As Double = 1
        Public tensileCapacity As Double = 100
        Public plateCapacity As Double = 100

        Public bondStrength As Double = 100

        Public blnDependant As Boolean
        <XmlArray("depending_materials"), XmlArrayItem("depending_material", GetType(Slope_DEF.DEPENDING_MATERIAL))>
        Public depending_materials As New ArrayList
    End Class
    <Serializable()> Public Class SUPPORT_PROPERTIES_SOIL_NAIL_HONGKONG_PRACTICE

        Public forceAppOption As FORCE_APPLICATION = FORCE_APPLICATION.PASSIVE
        Public spacing As Double = 1
        Public tensileCapacity As Double = 100 'kN

        Public blnDependant As Boolean
        Public bondDiameter As Double = 1
        Public BondFoS As Double = 1

        <XmlArray("depending_materials"), XmlArrayItem("depending_material", GetType(Slope_DEF.DEPENDING_MATERIAL))>
        Public depending_materials As New ArrayList
    End Class
    <Serializable()> Public Class SUPPORT_PROPERTIES_USER_DEFINED
        Public forceAppOption As FORCE_APPLICATION = FORCE_APPLICATION.ACTIVE
        Public force_orientation As FORCE_ORIENTATION_OPTION = FORCE_ORIENTATION_OPTION.BISECTOR_OF_PARALLEL_AND_TANGENT
        Public angle As Double = Double.MinValue

        ''' <summary>
        ''' Each stored Point element is read back as Support_POINT.
        ''' </summary>
        <XmlArray("PointList"), XmlArrayItem("Point", GetType(Slope_DEF.Support_POINT))>
        Public pointList As New ArrayList

    End Class

    ''' <summary>
    ''' Named support property set. Alongside supportType it keeps one property object per support
    ''' kind plus probability parameters indexed by PROBABILITY_INDEX_SUPPORT.
    ''' </summary>
    <Serializable()> Public Class SUPPORT_PROPERTIES

        Public supportPropertyID As Integer
        Public supportName As String
        Public supportType As SUPPORT_TYPE = SUPPORT_TYPE.END_ANCHORED
        ''' <summary>
        ''' In VB the number in the declaration is the upper bound, so the array has one slot per
        ''' enum value plus one; Have_Prob_Parameters reads slots 0 to count - 1.
        ''' </summary>
        Public Prob(GetType(PROBABILITY_INDEX_SUPPORT).GetEnumValues().Length) As ProbabilityParameters

        Private _forceApplication As FORCE_APPLICATION

        Public Property forceApplication As FORCE_APPLICATION
            Get
                Return _forceApplication
            End Get
            Set(value As FORCE_APPLICATION)
                Me._forceApplication = value
            End Set
        End Property
        Private _endAnchored As Slope_DEF.SUPPORT_PROPERTIES_END_ANCHORED
        Public Property endAnchored() As Slope_DEF.SUPPORT_PROPERTIES_END_ANCHORED
            Get
                Return Me._endAnchored
            End Get
            Set(value As Slope_DEF.SUPPORT_PROPERTIES_END_ANCHORED)
                Me._endAnchored = value
            End Set
        End Property
        Private _geotextile As Slope_DEF.SUPPORT_PROPERTIES_GEOTEXTILE
        Public Property geotextile() As Slope_DEF.SUPPORT_PROPERTIES_GEOTEXTILE
            Get
                Return Me._geotextile
            End Get
            Set(value As Slope_DEF.SUPPORT_PROPERTIES_GEOTEXTILE)
                Me._geotextile = value
            End Set
        End Property
        Private _groutedTieback As Slope_DEF.SUPPORT_PROPERTIES_GROUTED_TIEBACK
        Public Property groutedTieback() As Slope_DEF.SUPPORT_PROPERTIES_GROUTED_TIEBACK
            Get
                Return Me._groutedTieback
            End Get
            Set(value As Slope_DEF.SUPPORT_PROPERTIES_GROUTED_TIEBACK)
                Me._groutedTieback = value
            End Set
        End Property
        Private _groutedTiebackWFriction As Slope_DEF.SUPPORT_PROPERTIES_GROUTED_TIEBACK_WITH_FRICTION
        Public Property groutedTiebackWFriction() As Slope_DEF.SUPPORT_PROPERTIES_GROUTED_TIEBACK_WITH_FRICTION
            Get
                Return Me._groutedTiebackWFriction
            End Get
            Set(value As Slope_DEF.SUPPORT_PROPERTIES_GROUTED_TIEBACK_WITH_FRICTION)
                Me._groutedTiebackWFriction = value
            End Set
        End Property
        Private _microPile As Slope_DEF.SUPPORT_PROPERTIES_MICRO_PILE
        Public Property microPile() As Slope_DEF.SUPPORT_PROPERTIES_MICRO_PILE
            Get
                Return Me._microPile
            End Get
            Set(value As Slope_DEF.SUPPORT_PROPERTIES_MICRO_PILE)
                Me._microPile = value
            End Set
        End Property
        Private _soilNail As Slope_DEF.SUPPORT_PROPERTIES_SOIL_NAIL
        Public Property soilNail() As Slope_DEF.SUPPORT_PROPERTIES_SOIL_NAIL
            Get
                Return Me._soilNail
            End Get
            Set(value As Slope_DEF.SUPPORT_PROPERTIES_SOIL_NAIL)
                Me._soilNail = value
            End Set
        End Property
        Private _soilNailHongKong As Slope_DEF.SUPPORT_PROPERTIES_SOIL_NAIL_HONGKONG_PRACTICE
        Public Property soilNail_HongKong() As Slope_DEF.SUPPORT_PROPERTIES_SOIL_NAIL_HONGKONG_PRACTICE
            Get
                Return Me._soilNailHongKong
            End Get
            Set(value As Slope_DEF.SUPPORT_PROPERTIES_SOIL_NAIL_HONGKONG_PRACTICE)
                Me._soilNailHongKong = value
            End Set
        End Property
        Private _userDefined As Slope_DEF.SUPPORT_PROPERTIES_USER_DEFINED
        Public Property userDefined() As Slope_DEF.SUPPORT_PROPERTIES_USER_DEFINED
            Get
                Return Me._userDefined
            End Get
            Set(value As Slope_DEF.SUPPORT_PROPERTIES_USER_DEFINED)
                Me._userDefined = value
            End Set
        End Property

        Public Color As Color = Color.DarkOrange
        ''' <summary>
        ''' Color is saved through this string property under SupportColor, using SerializeColor on
        ''' write and DeserializeColor on read.
        ''' </summary>
        <XmlElement("SupportColor")>
        Public Property XmlColor As String
            Get
                Return SerializeColor(Color)
            End Get
            Set(value As String)
                Color = DeserializeColor(value)
            End Set
        End Property

        ''' <summary>
        ''' Only the end-anchored property object is created, matching the default supportType; the
        ''' other kind objects stay Nothing until assigned.
        ''' </summary>
        Public Sub New()

            Me.supportPropertyID = 1

            Me.supportName = ""
            Me.supportType = SUPPORT_TYPE.END_ANCHORED
            Me._endAnchored = New Slope_DEF.SUPPORT_PROPERTIES_END_ANCHORED

        End Sub
        ''' <summary>
        ''' True when any probability slot that Support_Probability_Included allows for this
        ''' supportType and the 2D/3D flag exists and has include on. Slots that are allowed but
        ''' Nothing are skipped.
        ''' </summary>
        Public Function Have_Prob_Parameters(bln3D As Boolean) As Boolean

            ' The loop index is cast to PROBABILITY_INDEX_SUPPORT, so the enum's values are taken
            ' to run 0, 1, 2 and so on, matching the array slots.
            For i As Integer = 0 To GetType(PROBABILITY_INDEX_SUPPORT).GetEnumValues().Length - 1

                If Slope_DEF.Support_Probability_Included(bln3D, Me.supportType, CType(i, PROBABILITY_INDEX_SUPPORT)) = True AndAlso Not Me.Prob(i) Is Nothing Then

                    If Me.Prob(i).include = True Then

                        Return True

                    End If

                End If

            Next

            Return False

        End Function
    End Class

    ''' <summary>
    ''' Support placed in the model, linked to a property set by PropertyID, with its geometry,
    ''' reinforcement spacing and per-stage on/off flags.
    ''' </summary>
    <Serializable()> Public Class SUPPORT : Implements ICloneable

        Public SupportID As Integer = 0

        Public Enabled As Boolean = True
        ''' <summary>
        ''' blnSet, Enabled and blnHaveBeenAssigned are copied by Clone along with the geometry.
        ''' </summary>
        Public blnSet As Boolean = False

        Public RegionID As Integer = -1

        Public blnHaveBeenAssigned As Boolean
        Public partNo As Integer = -1

        Public PropertyID As Integer = -1

        Public gStart As SIMPLE_2D_POINT_D
        Public gEnd As SIMPLE_2D_POINT_D

        Public PointStart As SIMPLE_2D_POINT_D
        Public PointEnd As SIMPLE_2D_POINT_D

        Public Length As Double = 10
        Public Distance As Double = 1
        Public SpaceIndex As REINFORCEMENT_SPACE = REINFORCEMENT_SPACE.BOUNDARY
        Public NumberofRF As Integer = 1
        Public mesh_spacing As Double = -1
        Public blnDistance As Boolean = False

        Public Orientation As LOAD_ORIENTATION = LOAD_ORIENTATION.NONE

        Public Angle As Double
        Public AngleFrom As Double
        Public AngleBoundary As Double
        Public BoundaryEdgeIndex As Integer

        <XmlArray("Line_Ps"), XmlArrayItem("P", GetType(SIMPLE_2D_POINT_D))>
        Public LinesList As New List(Of SIMPLE_2D_POINT_D)
        <XmlIgnore()>
        Public Selected As Boolean = False
        Public Show As Boolean = True

        Public ShowForceDistribution As Boolean = True

        Public blnStageIt As Boolean = False
        ''' <summary>
        ''' Per-stage switch rather than a factor, so stageFactor returns a Boolean; its default is
        ''' False, not 1.0 as for loads.
        ''' </summary>
        Public StageFactors As List(Of Boolean)

        ''' <summary>
        ''' Whether the support applies at a stage. A stage past the end of StageFactors keeps the
        ''' last value. A missing or empty list, a negative index, or running as EVNERA gives
        ''' False.
        ''' </summary>
        Public Function stageFactor(stageIndex As Integer) As Boolean
            If Not Me.StageFactors Is Nothing AndAlso stageIndex >= 0 AndAlso GlobalSettings.SoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
                If Me.StageFactors.Count > stageIndex Then
                    Return Me.StageFactors(stageIndex)
                Else
                    If Me.StageFactors.Count > 0 Then
                        Return Me.StageFactors(Me.StageFactors.Count - 1)
                    End If
                End If
            End If

            'Return Default factor for Slope : False
            Return False
        End Function

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Builds a new SUPPORT by copying the listed fields one by one; any field not assigned
        ''' here keeps the value the constructor gives it.
        ''' </summary>
        Public Overridable Function Clone() As Object Implements ICloneable.Clone
            Dim obj As SUPPORT = New SUPPORT

            obj.AngleBoundary = Me.AngleBoundary
            obj.AngleFrom = Me.AngleFrom

            obj.blnDistance = Me.blnDistance
            obj.blnHaveBeenAssigned = Me.blnHaveBeenAssigned

            obj.SupportID = Me.SupportID

            obj.blnSet = Me.blnSet
            obj.Enabled = Me.Enabled

            obj.BoundaryEdgeIndex = Me.BoundaryEdgeIndex

            obj.mesh_spacing = Me.mesh_spacing
            obj.Distance = Me.Distance

            obj.gEnd = Me.gEnd
            obj.gStart = Me.gStart
            obj.Length = Me.Length

            ' Points are added to the clone's own new list, so adding or removing points on one
            ' support's list leaves the other's list unchanged.
            For i As Integer = 0 To Me.LinesList.Count - 1
                obj.LinesList.Add(Me.LinesList(i))
            Next

            obj.NumberofRF = Me.NumberofRF
            obj.Orientation = Me.Orientation
            obj.PointEnd = Me.PointEnd
            obj.PointStart = Me.PointStart
            obj.PropertyID = Me.PropertyID
            obj.Selected = Me.Selected
            obj.Show = Me.Show
            obj.ShowForceDistribution = Me.ShowForceDistribution
            obj.SpaceIndex = Me.SpaceIndex

            Return obj


        End Function

    End Class

    ''' <summary>
    ''' Settings holders below keep an explicit parameterless constructor, which XmlSerializer uses
    ''' when reading them back.
    ''' </summary>
    <Serializable()> Public Class LIQUEFACTION_SETTINGS

        Public Mw As Double
        Public amax As Double
        Public rdMethod As LIQUEFACTION_rd_METHODS = LIQUEFACTION_rd_METHODS.Youd_Idriss
        Public MSF_Method As LIQUEFACTION_MSF_METHODS = LIQUEFACTION_MSF_METHODS.Boudlanger_Idriss

        Public thresholdFOS As Double = 1

        Public Sub New()

        End Sub
    End Class

    <Serializable()> Public Class LIQUEFACTION_STRENGTH
        Public blnContractive As Boolean
        Public t_Driving, t_ave_Seismic As Double
        Public Su_Yield, Su_Liquefied As Double
        Public FOS_Triggering As Double

        Public Sub New()

        End Sub

    End Class
    <Serializable()> Public Class RAPID_DRAWDOWN

        Public TaofT As Double          'Puu per unsatured density and thicknesss (TaofT)
        Public TaofD As Double 'Pwp per unsaturated soil density and the depth of the point (TaofD)

        Public Sub New()

        End Sub

    End Class

    ''' <summary>
    ''' Refinement counts with default values; TotalMassNumber is not saved and reads as 0 after
    ''' loading.
    ''' </summary>
    <Serializable()> Public Class AutoRefine_Settings

        Public DivisionsOnSlope As Integer = 10
        Public RadiusPerDivision As Integer = 10
        Public NumberIteration As Integer = 5
        Public PercentageforNextIteration As Integer = 50
        <XmlIgnore()>
        Public TotalMassNumber As Integer = 0
    End Class

    ''' <summary>
    ''' Each angle has its own use flag; both flags start off and the angles default to 45 and -45.
    ''' </summary>
    <Serializable> Public Class InitialAngleAtToe

        Public blnUseAngleUpper As Boolean = False
        Public blnUseAngleLower As Boolean = False
        Public AngleUpper As Double = 45
        Public AngleLower As Double = -45

    End Class
End Class
End Namespace
