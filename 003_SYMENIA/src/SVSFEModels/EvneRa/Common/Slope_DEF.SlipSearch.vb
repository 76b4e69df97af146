' Holds the serializable settings objects nested in Slope_DEF for a slope model: seismic
' coefficients, mesh element node lists, centre-radius grid and centre-line data, cuckoo search
' limits, and the block search definition. Seismic_Loading turns its stored coefficients into
' effective values through three functions, scaling them by objEuroCode.F_Seismic when a design
' standard other than None is active. BlockSearch keeps lists of points, lines, polylines and
' blocks that mark where slip surfaces may start and end. MakeBackCompatible builds these objects
' from an older left/right grid. RemoveNotValidObjects drops objects whose commonSettings.blnValid
' is False and orders line and polyline vertices by X, and FindStartAndEndPoints then reads those
' ends to flag which objects show the left or right angle. Fields marked XmlIgnore are kept out of
' XML serialization only, because the <Serializable> attribute still lets binary serialization
' include them.
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVMath.Utilities
Imports System.Drawing.Drawing2D
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSCAD
Imports SYMENIA.SVSCAD.CADDEF


Namespace SVSFEModels.EvneRa.Common

    Partial Public Class Slope_DEF

#Region "Seismic_Loading"
        ''' <summary>
        ''' Stores the horizontal and vertical pseudo-static coefficients and the spectral settings,
        ''' and exposes the effective values through Seismic_H, Seismic_V and Seismic_Kh0. Each of
        ''' these multiplies its stored value by objEuroCode.F_Seismic only when a Eurocode7 object
        ''' is passed and its DesignStardard is not None. For example, a stored 0.1 with F_Seismic
        ''' 1.2 gives 0.12.
        ''' </summary>
        <Serializable>
        Public Class Seismic_Loading
#Region "Variables"
            Public blnExcessPWP As Boolean = False
            Private _SeismicCoefficient_H As Double = 0.0#
            Private _SeismicCoefficient_V As Double = 0.0#
            Public Prob_H As ProbabilityParameters
            Public Prob_V As ProbabilityParameters
            Public blnCorrelated As Boolean = False
            Public sngCorrelatedCoefficient As Double = -0.5

            'Spectral Pseudo-Static
            Public blnUseSpectralPseudoStatic As Boolean = False
            ''' <summary>
            ''' The two pseudo-static flags are independent. blnUseConstantPseudoStatic gates
            ''' Seismic_H and blnUseSpectralPseudoStatic gates Seismic_Kh0. Nothing here stops both
            ''' from being True, or both False, at the same time.
            ''' </summary>
            Public blnUseConstantPseudoStatic As Boolean = True
            ''' <summary>
            ''' Base value returned by Seismic_Kh0, either as it is or scaled by the Eurocode
            ''' factor.
            ''' </summary>
            Public sngKh0 As Double = 0.0#
            Public sng_a As Double = 2.0#
            Public sng_b As Double = 2.0#
            Public Prob_Kh0 As ProbabilityParameters
            Public Mw As Double = 0.75
            Public blnUseSeedAndIdriss As Boolean = False

#End Region
            ''' <summary>
            ''' A plain wrapper over the backing field. Seismic_H reads it through this property,
            ''' while Seismic_V reads its own backing field directly, and both give the same value.
            ''' </summary>
            Public Property SeismicCoefficient_H() As Double
                Get
                    Return _SeismicCoefficient_H
                End Get
                Set(value As Double)
                    _SeismicCoefficient_H = value
                End Set
            End Property

            Public Property SeismicCoefficient_V() As Double
                Get
                    Return _SeismicCoefficient_V
                End Get
                Set(value As Double)
                    _SeismicCoefficient_V = value
                End Set
            End Property
            ''' <summary>
            ''' Returns 0 whenever blnUseConstantPseudoStatic is False, whatever
            ''' SeismicCoefficient_H holds. With the flag on, a Nothing objEuroCode or a None
            ''' standard gives the raw coefficient. Otherwise the coefficient is scaled, so 0.15
            ''' with F_Seismic 2.0 returns 0.3.
            ''' </summary>
            Public Function Seismic_H(ByVal objEuroCode As Eurocode7) As Double
                If blnUseConstantPseudoStatic Then
                    If objEuroCode IsNot Nothing AndAlso objEuroCode.DesignStardard <> Eurocode7.DESIGN_STANDARD.None Then
                        Return SeismicCoefficient_H * objEuroCode.F_Seismic
                    Else
                        Return SeismicCoefficient_H
                    End If
                Else
                    Return 0.0#
                End If

            End Function
            ''' <summary>
            ''' Unlike Seismic_H, this is not gated by either pseudo-static flag. A non-zero
            ''' vertical coefficient is therefore returned, scaled or raw, even when the horizontal
            ''' value comes back as 0.
            ''' </summary>
            Public Function Seismic_V(ByVal objEuroCode As Eurocode7) As Double
                If objEuroCode IsNot Nothing AndAlso objEuroCode.DesignStardard <> Eurocode7.DESIGN_STANDARD.None Then
                    Return _SeismicCoefficient_V * objEuroCode.F_Seismic
                Else
                    Return _SeismicCoefficient_V
                End If

            End Function

            ''' <summary>
            ''' Mirrors Seismic_H but is gated by blnUseSpectralPseudoStatic. With the flag off it
            ''' returns 0, and with it on sngKh0 0.2 and F_Seismic 1.5 give 0.3.
            ''' </summary>
            Public Function Seismic_Kh0(ByVal objEuroCode As Eurocode7) As Double
                If blnUseSpectralPseudoStatic Then
                    If objEuroCode IsNot Nothing AndAlso objEuroCode.DesignStardard <> Eurocode7.DESIGN_STANDARD.None Then
                        Return sngKh0 * objEuroCode.F_Seismic
                    Else
                        Return sngKh0
                    End If
                Else
                    Return 0.0#
                End If

            End Function

        End Class

#End Region

#Region "FEMElement"
        ''' <summary>
        ''' Pairs an element id with the integer node indices added to it, kept in the order they
        ''' were added.
        ''' </summary>
        <Serializable>
        Public Class FEMElement
            Private id As Integer
            ''' <summary>
            ''' An untyped ArrayList, so each node index is stored boxed and callers must cast items
            ''' back to Integer.
            ''' </summary>
            Private points As ArrayList

            Public Sub New(i As Integer)
                id = i
                points = New ArrayList()
            End Sub
            ''' <summary>
            ''' Appends without checking for duplicates, so adding the same index twice stores it
            ''' twice.
            ''' </summary>
            Public Sub addNodePoints(i As Integer)
                points.Add(i)
            End Sub
            Public Property getFEMId As Integer
                Get
                    Return id
                End Get
                Set(value As Integer)
                    id = value
                End Set

            End Property
            ''' <summary>
            ''' Returns the element's own list rather than a copy, so a caller that adds to or
            ''' removes from it changes the element's nodes.
            ''' </summary>
            Public ReadOnly Property getFEMPoints As ArrayList
                Get
                    Return points
                End Get
            End Property


        End Class
#End Region

#Region "Center-Radius Surface Grid"
        ''' <summary>
        ''' Groups a centre grid and a radius grid with an optional marker point and a centre line.
        ''' CenterPointList, RadiusPointList and the vertex arrays are working data left out of XML.
        ''' </summary>
        <Serializable()>
        Public Class CenterRadiusSurfaceGrid
            Public CenterGrid As Grid
            Public RadiusGrid As Grid
            Public Point As SIMPLE_2D_POINT_D
            Public ShowPoint As Boolean = True
            Public CenterLine As CenterLine
            <Xml.Serialization.XmlIgnoreAttribute()> Public CenterPointList As New ArrayList
            <Xml.Serialization.XmlIgnoreAttribute()> Public RadiusPointList As New ArrayList

            ''' <summary>
            ''' Point starts at (Double.MinValue, Double.MinValue) rather than at the origin, so
            ''' code reading it can compare against that value to tell it has not been placed.
            ''' </summary>
            Public Sub New()
                Me.Point = New SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)
            End Sub

            'Vertex Points
            Public nVertexCenterX As Integer
            Public nVertexCenterY As Integer
            ''' <summary>
            ''' A two-dimensional working array of centre vertices, excluded from XML, so an XML
            ''' load leaves it Nothing.
            ''' </summary>
            <Xml.Serialization.XmlIgnoreAttribute()> Public pVertexCenter(,) As SIMPLE_2D_POINT_D
            ', -----For radius grid--------
            <Xml.Serialization.XmlIgnoreAttribute()> Public nVertexRadius As Integer
            ''' <summary>
            ''' A three-dimensional working array for the radius grid. Like pVertexCenter, it is not
            ''' restored by XML deserialization.
            ''' </summary>
            <Xml.Serialization.XmlIgnoreAttribute()> Public pVertexRadius(,,) As Double


        End Class
#End Region

#Region "CenterLine"
        ''' <summary>
        ''' A segment from firstPoint to secondPoint with display settings. xIncre and yIncre are
        ''' working values excluded from XML, as is the Selected state.
        ''' </summary>
        <Serializable()>
        Public Class CenterLine
            Public firstPoint As SIMPLE_2D_POINT_D
            Public secondPoint As SIMPLE_2D_POINT_D
            Public Scale As Double
            ''' <summary>
            ''' Defaults to 5. It is stored here together with the other line settings.
            ''' </summary>
            Public LineIncrement As Integer = 5
            <Xml.Serialization.XmlIgnoreAttribute()> Public xIncre As Double
            <Xml.Serialization.XmlIgnoreAttribute()> Public yIncre As Double
            Public Show As Boolean

            <Xml.Serialization.XmlIgnoreAttribute()> Public Selected As Boolean

            Public LineStroke As CADDEF.LINE_STROKE

            ''' <summary>
            ''' Both end points start at Double.MinValue coordinates, as in CenterRadiusSurfaceGrid,
            ''' and the stroke defaults to a red line of weight 2 shown on screen.
            ''' </summary>
            Public Sub New()
                Show = True
                Selected = False
                Me.firstPoint = New SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)
                Me.secondPoint = New SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)
                LineStroke = New CADDEF.LINE_STROKE
                LineStroke.LineColor = Drawing.Color.Red
                LineStroke.LineWeight = 2
            End Sub
        End Class
#End Region

#Region "CuckooSearch"

        ''' <summary>
        ''' A plain settings holder with no methods. It stores iteration and nest counts, Pa, a node
        ''' count, and optional limits on Y, aspect ratio and X.
        ''' </summary>
        <Serializable>
        Public Class Cuckoo_Search

            Public nIterTotal As Integer = 100
            Public nTotalNests As Integer = 30
            Public Pa As Double = 0.35
            Public nNodes As Integer = 8


            Public blnAllowOnSameElevation As Boolean = False
            ''' <summary>
            ''' yMin and yMax have no defaults and carry no "unset" state of their own, so
            ''' blnUserSpecifiedY decides whether their values apply.
            ''' </summary>
            Public blnUserSpecifiedY As Boolean = False
            Public yMin As Double
            Public yMax As Double

            ''' <summary>
            ''' The aspect-ratio bounds both default to 1.0 and are paired with
            ''' blnUserSpecifiedAspectRatio in the same way as the Y limits.
            ''' </summary>
            Public blnUserSpecifiedAspectRatio As Boolean = False
            Public arMin As Double = 1.0#
            Public arMax As Double = 1.0#


            ''' <summary>
            ''' Nullable, so a limit that was never given (Nothing) stays distinct from a limit of
            ''' 0. The Y limits instead rely on a separate flag.
            ''' </summary>
            Public xMin As Nullable(Of Double)

            Public xMax As Nullable(Of Double)


        End Class
#End Region

#Region "Block Search"

#Region "Block_Search"
        ''' <summary>
        ''' Defines where block-type slip surfaces may start and end, as lists of points, lines,
        ''' polylines and blocks with left and right angle ranges. Before FindStartAndEndPoints
        ''' reads these objects, RemoveNotValidObjects should run so that line and polyline ends are
        ''' ordered left to right.
        ''' </summary>
        <Serializable>
        Public Class BlockSearch
            ''' <summary>
            ''' When True, objects are grouped by commonSettings.groupID, and each group gets its
            ''' own left and right extremes in FindStartAndEndPoints. When False, all valid objects
            ''' form a single group.
            ''' </summary>
            Public blnEnableGrouping As Boolean = False
            Public blnOnlyConvex As Boolean = True

            ''' <summary>
            ''' Default left range is 135 to 165 and default right range is 15 to 45.
            ''' FindStartAndEndPoints resets the starts or the ends if the left and right values are
            ''' equal.
            ''' </summary>
            Public AngleLeftStart As Double = 135.0#
            Public AngleLeftEnd As Double = 165.0#
            Public AngleRightStart As Double = 15.0#
            Public AngleRightEnd As Double = 45.0#

            ''' <summary>
            ''' Each object in these four lists carries a BlockSearch_Common holding its validity,
            ''' group ID, angle-display flags and stroke.
            ''' </summary>
            Public blockList As New List(Of BlockSearch_Block)
            Public pointList As New List(Of BlockSearch_Point)
            Public lineList As New List(Of BlockSearch_Line)
            Public polyLineList As New List(Of BlockSearch_Polyline)

            'For back compatibility
            Public blnUseRandomPoints As Boolean = False
            ''' <summary>
            ''' Converts the older BlockSlipSurfaceGrid into the object lists. It copies the angle
            ''' ranges and counts, then maps each of LeftGrid and RightGrid to one object by its
            ''' shape. A grid collapsed to a spot becomes a point, a grid with no height becomes a
            ''' line, and any other grid becomes a four-corner block. Every new object is validated
            ''' without a message and added even if invalid, so RemoveNotValidObjects is what later
            ''' drops invalid ones.
            ''' </summary>
            Public Sub MakeBackCompatible(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal BlockSearchGrid As BlockSlipSurfaceGrid)
                Me.AngleLeftStart = BlockSearchGrid.AngleLeftStart
                Me.AngleLeftEnd = BlockSearchGrid.AngleLeftEnd
                Me.AngleNum_Left = BlockSearchGrid.AngleLeftNum

                Me.AngleRightStart = BlockSearchGrid.AngleRightStart
                Me.AngleRightEnd = BlockSearchGrid.AngleRightEnd
                Me.AngleNum_Right = BlockSearchGrid.AngleRightNum

                'convert to back compatible
                blnUseRandomPoints = False
                ' Point case: TopLeft, BottomLeft and TopRight all lie within 0.001 of each other
                ' in both X and Y. For example, TopLeft (10,5), BottomLeft (10,5) and TopRight
                ' (10.0005,5) give a single point at (10,5). The increments on the data source's
                ' grid are set to 0 to match.
                If ((Math.Abs(BlockSearchGrid.LeftGrid.TopLeft.X - BlockSearchGrid.LeftGrid.BottomLeft.X) < 0.001 AndAlso Math.Abs(BlockSearchGrid.LeftGrid.TopLeft.X - BlockSearchGrid.LeftGrid.TopRight.X) < 0.001 AndAlso Math.Abs(BlockSearchGrid.LeftGrid.TopLeft.X - BlockSearchGrid.LeftGrid.TopLeft.X) < 0.001)) AndAlso ((Math.Abs(BlockSearchGrid.LeftGrid.TopLeft.Y - BlockSearchGrid.LeftGrid.BottomLeft.Y) < 0.001 AndAlso Math.Abs(BlockSearchGrid.LeftGrid.TopLeft.Y - BlockSearchGrid.LeftGrid.TopRight.Y) < 0.001 AndAlso Math.Abs(BlockSearchGrid.LeftGrid.TopLeft.Y - BlockSearchGrid.LeftGrid.TopLeft.Y) < 0.001)) Then
                    svDataSource.slpSlope2D.BlockSearchGrid.LeftGrid.XIncreasement = 0
                    svDataSource.slpSlope2D.BlockSearchGrid.LeftGrid.YIncreasement = 0

                    ' ValidatePoint runs before the stroke and left-angle flag are set. Passing
                    ' False keeps it from showing a message box during conversion.
                    Dim thePoint = New BlockSearch_Point
                    thePoint.p1 = New SIMPLE_2D_POINT_D(BlockSearchGrid.LeftGrid.TopLeft.X, BlockSearchGrid.LeftGrid.TopLeft.Y)
                    thePoint.ValidatePoint(svDataSource, False)
                    thePoint.commonSettings.LineStroke = BlockSearchGrid.LeftGrid.LineStroke
                    thePoint.commonSettings.showLeftAngle = True
                    Me.pointList.Add(thePoint)

                ElseIf ((Math.Abs(BlockSearchGrid.LeftGrid.TopLeft.Y - BlockSearchGrid.LeftGrid.BottomLeft.Y) < 0.001 AndAlso Math.Abs(BlockSearchGrid.LeftGrid.TopRight.Y - BlockSearchGrid.LeftGrid.BottomRight.Y) < 0.001)) Then
                    ' Line case: the top and bottom edges share Y within 0.001 on both sides, so
                    ' the grid has no height. For example, TopLeft (0,10), TopRight (20,10) and
                    ' BottomLeft (0,10.0004) become a line from x 0 to x 20 that uses
                    ' XIncreasement as its increment. Only the Y increment on the source grid is
                    ' zeroed.
                    svDataSource.slpSlope2D.BlockSearchGrid.LeftGrid.YIncreasement = 0

                    Dim theLine = New BlockSearch_Line
                    theLine.p1 = New SIMPLE_2D_POINT_D(BlockSearchGrid.LeftGrid.TopLeft.X, BlockSearchGrid.LeftGrid.TopLeft.Y)
                    theLine.p2 = New SIMPLE_2D_POINT_D(BlockSearchGrid.LeftGrid.TopRight.X, BlockSearchGrid.LeftGrid.TopRight.Y)
                    theLine.nIncrement = BlockSearchGrid.LeftGrid.XIncreasement
                    theLine.ValidateLine(svDataSource, False)
                    theLine.commonSettings.LineStroke = BlockSearchGrid.LeftGrid.LineStroke
                    theLine.commonSettings.showLeftAngle = True
                    Me.lineList.Add(theLine)
                Else
                    ' Block case: pVertex takes the corners in the order TopLeft, BottomLeft,
                    ' BottomRight, TopRight, which walks the perimeter. The named corner fields
                    ' receive the same four values.
                    Dim theBlock = New BlockSearch_Block
                    theBlock.pVertex(0) = BlockSearchGrid.LeftGrid.TopLeft
                    theBlock.pVertex(1) = BlockSearchGrid.LeftGrid.BottomLeft
                    theBlock.pVertex(2) = BlockSearchGrid.LeftGrid.BottomRight
                    theBlock.pVertex(3) = BlockSearchGrid.LeftGrid.TopRight

                    theBlock.TopLeft = BlockSearchGrid.LeftGrid.TopLeft
                    theBlock.BottomLeft = BlockSearchGrid.LeftGrid.BottomLeft
                    theBlock.TopRight = BlockSearchGrid.LeftGrid.TopRight
                    theBlock.BottomRight = BlockSearchGrid.LeftGrid.BottomRight

                    theBlock.nIncrement_X = BlockSearchGrid.LeftGrid.XIncreasement
                    theBlock.nIncrement_Y = BlockSearchGrid.LeftGrid.YIncreasement
                    theBlock.commonSettings.LineStroke = BlockSearchGrid.LeftGrid.LineStroke

                    theBlock.commonSettings.showLeftAngle = True
                    ' Here validation comes after the corners, increments, stroke and angle flag
                    ' are set, whereas the point and line cases validate before setting stroke and
                    ' flag.
                    theBlock.ValidateBlock(svDataSource, False)
                    Me.blockList.Add(theBlock)
                End If

                ' The right grid follows the same three shape tests as the left grid, but its
                ' objects get showRightAngle instead of showLeftAngle.
                If ((Math.Abs(BlockSearchGrid.RightGrid.TopLeft.X - BlockSearchGrid.RightGrid.BottomLeft.X) < 0.001 AndAlso Math.Abs(BlockSearchGrid.RightGrid.TopLeft.X - BlockSearchGrid.RightGrid.TopRight.X) < 0.001 AndAlso Math.Abs(BlockSearchGrid.RightGrid.TopLeft.X - BlockSearchGrid.RightGrid.TopLeft.X) < 0.001)) AndAlso ((Math.Abs(BlockSearchGrid.RightGrid.TopLeft.Y - BlockSearchGrid.RightGrid.BottomLeft.Y) < 0.001 AndAlso Math.Abs(BlockSearchGrid.RightGrid.TopLeft.Y - BlockSearchGrid.RightGrid.TopRight.Y) < 0.001 AndAlso Math.Abs(BlockSearchGrid.RightGrid.TopLeft.Y - BlockSearchGrid.RightGrid.TopLeft.Y) < 0.001)) Then
                    svDataSource.slpSlope2D.BlockSearchGrid.RightGrid.XIncreasement = 0
                    svDataSource.slpSlope2D.BlockSearchGrid.RightGrid.YIncreasement = 0

                    Dim thePoint = New BlockSearch_Point
                    thePoint.p1 = New SIMPLE_2D_POINT_D(BlockSearchGrid.RightGrid.TopLeft.X, BlockSearchGrid.RightGrid.TopLeft.Y)
                    thePoint.ValidatePoint(svDataSource, False)
                    thePoint.commonSettings.LineStroke = BlockSearchGrid.RightGrid.LineStroke
                    thePoint.commonSettings.showRightAngle = True
                    Me.pointList.Add(thePoint)

                ElseIf ((Math.Abs(BlockSearchGrid.RightGrid.TopLeft.Y - BlockSearchGrid.RightGrid.BottomLeft.Y) < 0.001 AndAlso Math.Abs(BlockSearchGrid.RightGrid.TopRight.Y - BlockSearchGrid.RightGrid.BottomRight.Y) < 0.001)) Then
                    svDataSource.slpSlope2D.BlockSearchGrid.RightGrid.YIncreasement = 0

                    Dim theLine = New BlockSearch_Line
                    theLine.p1 = New SIMPLE_2D_POINT_D(BlockSearchGrid.RightGrid.TopLeft.X, BlockSearchGrid.RightGrid.TopLeft.Y)
                    theLine.p2 = New SIMPLE_2D_POINT_D(BlockSearchGrid.RightGrid.TopRight.X, BlockSearchGrid.RightGrid.TopRight.Y)
                    theLine.nIncrement = BlockSearchGrid.RightGrid.XIncreasement
                    theLine.ValidateLine(svDataSource, False)
                    theLine.commonSettings.LineStroke = BlockSearchGrid.RightGrid.LineStroke
                    theLine.commonSettings.showRightAngle = True
                    Me.lineList.Add(theLine)
                Else
                    Dim theBlock = New BlockSearch_Block
                    theBlock.pVertex(0) = BlockSearchGrid.RightGrid.TopLeft
                    theBlock.pVertex(1) = BlockSearchGrid.RightGrid.BottomLeft
                    theBlock.pVertex(2) = BlockSearchGrid.RightGrid.BottomRight
                    theBlock.pVertex(3) = BlockSearchGrid.RightGrid.TopRight

                    theBlock.TopLeft = BlockSearchGrid.RightGrid.TopLeft
                    theBlock.BottomLeft = BlockSearchGrid.RightGrid.BottomLeft
                    theBlock.TopRight = BlockSearchGrid.RightGrid.TopRight
                    theBlock.BottomRight = BlockSearchGrid.RightGrid.BottomRight

                    theBlock.nIncrement_X = BlockSearchGrid.RightGrid.XIncreasement
                    theBlock.nIncrement_Y = BlockSearchGrid.RightGrid.YIncreasement
                    theBlock.commonSettings.LineStroke = BlockSearchGrid.RightGrid.LineStroke

                    theBlock.commonSettings.showRightAngle = True
                    theBlock.ValidateBlock(svDataSource, False)
                    Me.blockList.Add(theBlock)
                End If

            End Sub

            ''' <summary>
            ''' For each group, finds the smallest left-end X and the largest right-end X over valid
            ''' objects. A second pass then flags showLeftAngle on every object whose left end
            ''' equals that minimum and showRightAngle on every object whose right end equals that
            ''' maximum, and clears the flags on the others. Invalid objects are skipped and keep
            ''' whatever flags they had.
            ''' </summary>
            Public Sub FindStartAndEndPoints()
                Dim nTotalGroups = Total_Groups()

                ' Declared with upper bound nTotalGroups, which VB turns into nTotalGroups+1
                ' slots, but only indices 0 to nTotalGroups-1 are filled. xAngleVertex and
                ' yAngleVertex are allocated here but not read later in this method.
                Dim xMins = New Double(nTotalGroups) {}
                Dim xMaxes = New Double(nTotalGroups) {}
                Dim xAngleVertex = New Double(nTotalGroups) {}
                Dim yAngleVertex = New Double(nTotalGroups) {}

                ' Equal left and right values are replaced with 135 and 45, applied separately to
                ' the starts and the ends. For example, both starts at 90 become a left start of
                ' 135 and a right start of 45.
                If Me.AngleLeftStart = Me.AngleRightStart Then
                    Me.AngleLeftStart = 135.0#
                    Me.AngleRightStart = 45.0#
                End If
                If Me.AngleLeftEnd = Me.AngleRightEnd Then
                    Me.AngleLeftEnd = 135.0#
                    Me.AngleRightEnd = 45.0#
                End If


                ' Loop index i stands for groupID i+1, so grouped objects are expected to use IDs
                ' 1 to Total_Groups without gaps. If grouping is on and no object is valid,
                ' Total_Groups is 0 and this loop does not run.
                For i As Integer = 0 To nTotalGroups - 1
                    xMins(i) = Double.MaxValue
                    xMaxes(i) = Double.MinValue

                    Dim nGroupID As Integer
                    nGroupID = i + 1
                    For j As Integer = 0 To blockList.Count - 1
                        If blockList(j).commonSettings.blnValid Then
                            If Me.blnEnableGrouping = False OrElse (Me.blnEnableGrouping = True AndAlso blockList(j).commonSettings.groupID = nGroupID) Then
                                ' A block contributes TopLeft.X as its left end and TopRight.X as
                                ' its right end. If the group has no valid objects, the minimum
                                ' stays Double.MaxValue and the maximum stays Double.MinValue.
                                If blockList(j).TopLeft.X < xMins(i) Then xMins(i) = blockList(j).TopLeft.X
                                If blockList(j).TopRight.X > xMaxes(i) Then xMaxes(i) = blockList(j).TopRight.X
                            End If
                        End If
                    Next

                    For j As Integer = 0 To pointList.Count - 1
                        If pointList(j).commonSettings.blnValid Then
                            If Me.blnEnableGrouping = False OrElse (Me.blnEnableGrouping = True AndAlso pointList(j).commonSettings.groupID = nGroupID) Then
                                ' A point gives the same X for both ends, so a point that is alone
                                ' in its group gets both the left and the right angle flag.
                                If pointList(j).p1.X < xMins(i) Then xMins(i) = pointList(j).p1.X
                                If pointList(j).p1.X > xMaxes(i) Then xMaxes(i) = pointList(j).p1.X
                            End If
                        End If
                    Next

                    For j As Integer = 0 To Me.lineList.Count - 1
                        If Me.lineList(j).commonSettings.blnValid Then
                            If Me.blnEnableGrouping = False OrElse (Me.blnEnableGrouping = True AndAlso Me.lineList(j).commonSettings.groupID = nGroupID) Then
                                ' Treats p1 as the left end and p2 as the right end, which holds
                                ' after SortBlock_Line has put the smaller X first.
                                If Me.lineList(j).p1.X < xMins(i) Then xMins(i) = Me.lineList(j).p1.X
                                If Me.lineList(j).p2.X > xMaxes(i) Then xMaxes(i) = Me.lineList(j).p2.X
                            End If
                        End If
                    Next

                    For j As Integer = 0 To polyLineList.Count - 1
                        If polyLineList(j).commonSettings.blnValid Then
                            If Me.blnEnableGrouping = False OrElse (Me.blnEnableGrouping = True AndAlso polyLineList(j).commonSettings.groupID = nGroupID) Then
                                ' Reads the first vertex as the left end and vertex nVertex-1 as
                                ' the right end, which relies on the polyline having been sorted
                                ' by SortBlock_PolyLine.
                                If polyLineList(j).pVertex(0).X < xMins(i) Then xMins(i) = polyLineList(j).pVertex(0).X
                                If polyLineList(j).pVertex(polyLineList(j).nVertex - 1).X > xMaxes(i) Then xMaxes(i) = polyLineList(j).pVertex(polyLineList(j).nVertex - 1).X
                            End If
                        End If
                    Next

                    'left angle and right angle
                    For j As Integer = 0 To blockList.Count - 1
                        ' Exact equality is enough here because the extremes were copied from
                        ' these same coordinates. Ties flag every matching object, so two blocks
                        ' that both start at x 12 both show the left angle.
                        If blockList(j).commonSettings.blnValid Then
                            If Me.blnEnableGrouping = False OrElse (Me.blnEnableGrouping = True AndAlso blockList(j).commonSettings.groupID = nGroupID) Then
                                If blockList(j).TopLeft.X = xMins(i) Then
                                    blockList(j).commonSettings.showLeftAngle = True
                                Else
                                    blockList(j).commonSettings.showLeftAngle = False
                                End If
                                If blockList(j).TopRight.X = xMaxes(i) Then
                                    blockList(j).commonSettings.showRightAngle = True
                                Else
                                    blockList(j).commonSettings.showRightAngle = False
                                End If
                            End If
                        End If
                    Next
                    For j As Integer = 0 To pointList.Count - 1
                        If pointList(j).commonSettings.blnValid Then
                            If Me.blnEnableGrouping = False OrElse (Me.blnEnableGrouping = True AndAlso pointList(j).commonSettings.groupID = nGroupID) Then
                                If pointList(j).p1.X = xMins(i) Then
                                    pointList(j).commonSettings.showLeftAngle = True
                                Else
                                    pointList(j).commonSettings.showLeftAngle = False
                                End If
                                If pointList(j).p1.X = xMaxes(i) Then
                                    pointList(j).commonSettings.showRightAngle = True
                                Else
                                    pointList(j).commonSettings.showRightAngle = False
                                End If
                            End If
                        End If
                    Next
                    For j As Integer = 0 To Me.lineList.Count - 1
                        If Me.lineList(j).commonSettings.blnValid Then
                            If Me.blnEnableGrouping = False OrElse (Me.blnEnableGrouping = True AndAlso Me.lineList(j).commonSettings.groupID = nGroupID) Then
                                If Me.lineList(j).p1.X = xMins(i) Then
                                    Me.lineList(j).commonSettings.showLeftAngle = True
                                Else
                                    Me.lineList(j).commonSettings.showLeftAngle = False
                                End If
                                If Me.lineList(j).p2.X = xMaxes(i) Then
                                    Me.lineList(j).commonSettings.showRightAngle = True
                                Else
                                    Me.lineList(j).commonSettings.showRightAngle = False
                                End If
                            End If
                        End If
                    Next
                    For j As Integer = 0 To polyLineList.Count - 1
                        If polyLineList(j).commonSettings.blnValid Then
                            If Me.blnEnableGrouping = False OrElse (Me.blnEnableGrouping = True AndAlso polyLineList(j).commonSettings.groupID = nGroupID) Then
                                If polyLineList(j).pVertex(0).X = xMins(i) Then
                                    polyLineList(j).commonSettings.showLeftAngle = True
                                Else
                                    polyLineList(j).commonSettings.showLeftAngle = False
                                End If
                                If polyLineList(j).pVertex(polyLineList(j).nVertex - 1).X = xMaxes(i) Then
                                    polyLineList(j).commonSettings.showRightAngle = True
                                Else
                                    polyLineList(j).commonSettings.showRightAngle = False
                                End If
                            End If
                        End If
                    Next

                Next


            End Sub

            ''' <summary>
            ''' Walks each list from the end so that RemoveAt does not shift items still waiting to
            ''' be checked. Sorting runs only after removal, so only surviving lines and polylines
            ''' are reordered.
            ''' </summary>
            Public Sub RemoveNotValidObjects()

                'remove no use blocks
                For i As Integer = Me.blockList.Count - 1 To 0 Step -1
                    If Me.blockList(i).commonSettings.blnValid = False Then Me.blockList.RemoveAt(i)
                Next
                'remove no use Pointlist
                For i As Integer = Me.pointList.Count - 1 To 0 Step -1
                    If Me.pointList(i).commonSettings.blnValid = False Then Me.pointList.RemoveAt(i)
                Next
                'remove no use lineList
                For i As Integer = Me.lineList.Count - 1 To 0 Step -1
                    If Me.lineList(i).commonSettings.blnValid = False Then Me.lineList.RemoveAt(i)
                Next
                'remove no use polyLineList
                For i As Integer = Me.polyLineList.Count - 1 To 0 Step -1
                    If Me.polyLineList(i).commonSettings.blnValid = False Then Me.polyLineList.RemoveAt(i)
                Next

                'Sort
                For Each theLine As BlockSearch_Line In Me.lineList
                    Me.SortBlock_Line(theLine)
                Next

                'Sort
                For Each thePolyLine As BlockSearch_Polyline In Me.polyLineList
                    Me.SortBlock_PolyLine(thePolyLine)
                Next

            End Sub

            ''' <summary>
            ''' Puts the smaller X in p1. For a vertical line, p1 becomes the higher point, so p1
            ''' (5,2) and p2 (5,8) swap to give p1 (5,8).
            ''' </summary>
            Private Sub SortBlock_Line(theLine As BlockSearch_Line)
                If theLine.p1.X > theLine.p2.X OrElse (theLine.p1.X = theLine.p2.X AndAlso theLine.p1.Y < theLine.p2.Y) Then
                    Dim swapPoint = theLine.p1
                    theLine.p1 = theLine.p2
                    theLine.p2 = swapPoint
                End If
            End Sub
            ''' <summary>
            ''' Sorts vertices 0 to nVertex-1 with the shared quick sort, then makes a single pass
            ''' that swaps each adjacent pair with equal X so the higher Y comes first. For example,
            ''' (4,1),(4,6) becomes (4,6),(4,1). With fewer than two vertices the loop does not run.
            ''' </summary>
            Private Sub SortBlock_PolyLine(thePolyLine As BlockSearch_Polyline)

                Algorithms.QuickSortIncr_for_Point2DpVertex(thePolyLine.pVertex, 0, thePolyLine.nVertex - 1)
                For i As Integer = 0 To thePolyLine.nVertex - 2
                    If thePolyLine.pVertex(i).X = thePolyLine.pVertex(i + 1).X AndAlso thePolyLine.pVertex(i).Y < thePolyLine.pVertex(i + 1).Y Then
                        Dim swapPoint = thePolyLine.pVertex(i)
                        thePolyLine.pVertex(i) = thePolyLine.pVertex(i + 1)
                        thePolyLine.pVertex(i + 1) = swapPoint
                    End If
                Next

            End Sub

            ''' <summary>
            ''' Returns 1 when grouping is off. Otherwise it counts the distinct groupIDs among
            ''' valid objects of all four kinds. For example, valid points in group 1, valid lines
            ''' in group 2 and an invalid block in group 3 give 2, and no valid objects give 0.
            ''' </summary>
            Public Function Total_Groups() As Integer
                If Me.blnEnableGrouping = False Then Return 1
                Dim nGroupIDs As New List(Of Integer)

                For Each eachPoint In Me.pointList
                    If eachPoint.commonSettings.blnValid Then
                        If nGroupIDs.Contains(eachPoint.commonSettings.groupID) = False Then
                            nGroupIDs.Add(eachPoint.commonSettings.groupID)
                        End If
                    End If

                Next

                For Each eachLine In Me.lineList
                    If eachLine.commonSettings.blnValid Then
                        If nGroupIDs.Contains(eachLine.commonSettings.groupID) = False Then
                            nGroupIDs.Add(eachLine.commonSettings.groupID)
                        End If
                    End If
                Next

                For Each eachPolyLine In Me.polyLineList
                    If eachPolyLine.commonSettings.blnValid Then
                        If nGroupIDs.Contains(eachPolyLine.commonSettings.groupID) = False Then
                            nGroupIDs.Add(eachPolyLine.commonSettings.groupID)
                        End If
                    End If
                Next

                For Each eachBlock In Me.blockList
                    If eachBlock.commonSettings.blnValid Then
                        If nGroupIDs.Contains(eachBlock.commonSettings.groupID) = False Then
                            nGroupIDs.Add(eachBlock.commonSettings.groupID)
                        End If
                    End If
                Next

                Return nGroupIDs.Count

            End Function

            ''' <summary>
            ''' Counts for the left and right angle ranges, defaulting to 1. MakeBackCompatible
            ''' overwrites them with the older grid's AngleLeftNum and AngleRightNum.
            ''' </summary>
            Public AngleNum_Left As Integer = 1
            Public AngleNum_Right As Integer = 1

            ''' <summary>
            ''' Working arrays of angles for each side, kept out of XML.
            ''' </summary>
            <Xml.Serialization.XmlIgnoreAttribute()> Public pVertexAngleLeft() As Double
            <Xml.Serialization.XmlIgnoreAttribute()> Public pVertexAngleRight() As Double

        End Class

        ''' <summary>
        ''' Per-object settings shared by points, lines, polylines and blocks. blnValid starts
        ''' False, so a new object counts as invalid until its Validate method passes. The angle
        ''' flags start False until FindStartAndEndPoints or MakeBackCompatible sets them.
        ''' </summary>
        <Serializable>
        Public Class BlockSearch_Common
            Public groupID As Integer = 1
            Public blnValid As Boolean = False
            <Xml.Serialization.XmlIgnoreAttribute()> Public Selected As Boolean = False

            Public showLeftAngle As Boolean
            Public showRightAngle As Boolean

            Public LineStroke As CADDEF.LINE_STROKE

            Public Sub New()
                LineStroke = New CADDEF.LINE_STROKE
                LineStroke.LineColor = Drawing.Color.Black
                LineStroke.LineWeight = 2
                LineStroke.LineStyle = CADDEF.SYMENIA_LINE_STYLE.SOLID
            End Sub

            ''' <summary>
            ''' Builds a new LINE_STROKE from the given one rather than storing the argument itself.
            ''' MakeBackCompatible later replaces the stroke by assigning the older grid's
            ''' LineStroke directly.
            ''' </summary>
            Public Sub New(lineStroke As CADDEF.LINE_STROKE)
                Me.LineStroke = New CADDEF.LINE_STROKE(lineStroke)
            End Sub
        End Class
#Region "BlockSearch - Point"
        <Serializable>
        Public Class BlockSearch_Point
            ''' <summary>
            ''' Points get their own default stroke in dark grey, passed through the copying
            ''' constructor, instead of the black default used by lines.
            ''' </summary>
            Public commonSettings As New BlockSearch_Common(New CADDEF.LINE_STROKE(1, CADDEF.SYMENIA_LINE_STYLE.SOLID, Drawing.Color.DarkGray))
            Public p1 As SIMPLE_2D_POINT_D

            ''' <summary>
            ''' Sets blnValid to True, then to False if SYMENIAUtilities.Geometry.PointInsideRegions
            ''' reports that p1 is not inside any region of the data source. The region and outside
            ''' indicators it returns are not used. The return value always equals the final
            ''' blnValid.
            ''' </summary>
            Public Function ValidatePoint(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal blnMessage As Boolean) As Boolean

                commonSettings.blnValid = True
                Dim sysType As GeneralDEF.SYSTEM_TYPE = svDataSource.SystemType
                Dim rgFocusList As ArrayList = svDataSource.RegionInfoList
                Dim topXValue = Me.p1.X
                Dim topYValue = Me.p1.Y

                Dim nRG As Integer = -1
                Dim nIP As Integer = -1
                Dim blnOutSide As Boolean = False
                Dim blnAppliance As Boolean = False
                ' Coming from SVTopography we need to check if there is even a region.
                If (Not SYMENIAUtilities.Geometry.PointInsideRegions(sysType, rgFocusList, topXValue, topYValue, nRG, nIP, blnOutSide, blnAppliance)) Then
                    commonSettings.blnValid = False
                End If

                ' The message box appears only when blnMessage is True. MakeBackCompatible passes
                ' False, so conversion reports nothing and simply leaves the point marked invalid.
                If commonSettings.blnValid = False Then
                    If blnMessage Then MessageBox.Show("The point must be inside the regions!", GlobalSettings.Language.Translate("TR_BlockSearch"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
                Return True
            End Function
        End Class
#End Region

#Region "BlockSearch - Line"
        <Serializable>
        Partial Public Class BlockSearch_Line
            ''' <summary>
            ''' Uses the parameterless BlockSearch_Common, so lines default to a solid black stroke
            ''' of weight 2.
            ''' </summary>
            Public commonSettings As New BlockSearch_Common
            Public p1 As SIMPLE_2D_POINT_D
            Public p2 As SIMPLE_2D_POINT_D
            ''' <summary>
            ''' Defaults to 5. MakeBackCompatible sets it from the older grid's XIncreasement.
            ''' </summary>
            Public nIncrement As Integer = 5
            ''' <summary>
            ''' Working vertices for the line, kept out of XML serialization.
            ''' </summary>
            <Xml.Serialization.XmlIgnoreAttribute()> Public pVertexFixed() As SIMPLE_2D_POINT_D


        End Class
#End Region


#End Region

#End Region



    End Class


End Namespace
