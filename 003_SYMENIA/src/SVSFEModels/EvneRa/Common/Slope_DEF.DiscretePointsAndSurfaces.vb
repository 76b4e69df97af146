' Holds the slope-model data types nested in Slope_DEF: discrete-point interpolation onto a mesh
' or 3D grid, plus tension crack, slice boundary, blast disturbance zone, side function,
' piezometric line and slip surface definitions. DiscretePoints.CalculateGridPointValue chooses
' between a native kriging routine and spline coefficients, based on the running software and the
' initial condition's interpolation index. It writes results into MeshPointValues for non-3D
' systems or gridPointValues_3D for 3D, and both must already be sized by the caller. The line and
' surface classes receive points as a two-row array (row 0 is X, row 1 is Y) and replace their
' vertex arrays wholesale. TensionCrack also clips each of its three lines against the model
' regions and ground surface.
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIABaseClass
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSCAD
Imports SYMENIA.CalroTec

Namespace SVSFEModels.EvneRa.Common
Partial Public Class Slope_DEF

    Partial Public Class DiscretePoints
        Inherits SYMENIAContourSettings
        'Kriging data here

        ' Points (For Kriging)
'        <Xml.Serialization.XmlIgnore()>
'        Public pVertex() As SVCommon.Geometry.SIMPLE_3D_POINT_D
        ''' <summary>
        ''' Not serialized, so pVertex and pUw must be filled again before interpolation after
        ''' loading.
        ''' </summary>
'        <Xml.Serialization.XmlIgnore()>
'        Public pUw() As Double

        ' Kriging parameters

        'Variogram parameters
        'grid discretization

        ''' <summary>
        ''' Mesh values, mesh coordinates and the 3D grid are not serialized and must be supplied
        ''' before calculation.
        ''' </summary>
'        <Xml.Serialization.XmlIgnore()>
'        Public MeshPointValues As List(Of Double)
'        <Xml.Serialization.XmlIgnore()>
'        Public MeshCoordinates As SVCommon.Geometry.Polygon2d

'        <Xml.Serialization.XmlIgnore()>
'        Public gridPointValues_3D(,,) As Double


        Public Function CalculateGridPointValue(svDataSource As SYMENIAFrontEndModelSource, ui As Boolean, ByRef progressValue As Integer, ByRef isCancelled As Boolean) As Boolean
            'interpolate grid-------------------

            Dim xRange As Double
            Dim yRange As Double
            Dim zRange As Double
            Dim X1, X2, Y1, Y2, Z1, Z2 As Double

            ' Node spacing along each axis, which needs grid counts of at least 2. For example,
            ' xMin 0, xMax 10 and gridX 5 give a spacing of 2.5, so the nodes sit at 0, 2.5, 5,
            ' 7.5 and 10.
            xRange = (Me.xMax - Me.xMin) / (Me.gridX - 1)
            yRange = (Me.yMax - Me.yMin) / (Me.gridY - 1)
            zRange = (Me.zMax - Me.zMin) / (Me.gridZ - 1)

            ' Stays an empty coefficient set if the software ID matches neither branch below, in
            ' which case the later evaluation runs with these defaults.
            Dim spl_coeff As New SPLINE_COEFFICIENT
            ' The two products keep their interpolation settings on different initial conditions.
            ' EvneRa reads the PWP variable and SVSolid reads the head variable, and each checks
            ' its discrete interpolation index to choose kriging or spline.
            If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
                Dim initCondition = svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1)
                If initCondition.DiscreteInterpolationIndex = Constant.DISCRETE_INTERPOLATION_METHOD_INDEX.Kriging Then
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        ' Kriging fills the mesh or grid itself and returns its own success flag,
                        ' so the spline steps and the final Return True are skipped.
                        Return Interpolate_Kriging_3D(ui, progressValue, isCancelled)
                    Else
                        Return Interpolate_Kriging_2D(ui, progressValue, isCancelled)
                    End If
                End If

                ' For EvneRa the coefficients are stored in the global slope analysis settings.
                ' For SVSolid they are stored on the head initial condition.
                PWP.DiscretePointsCoefficient(svDataSource.SystemType, Me, svDataSource.GlobalModelSettings.SlopeAnalysisSettings.PWP_SplineCoefficient)
                ' The coefficients are first computed into the settings object, and then that same
                ' object is used for every evaluation below.
                spl_coeff = svDataSource.GlobalModelSettings.SlopeAnalysisSettings.PWP_SplineCoefficient
            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
                Dim initCondition = svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1)
                If initCondition.DiscreteInterpolationIndex = Constant.DISCRETE_INTERPOLATION_METHOD_INDEX.Kriging Then
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        Return Interpolate_Kriging_3D(ui, progressValue, isCancelled)
                    Else
                        Return Interpolate_Kriging_2D(ui, progressValue, isCancelled)
                    End If
                Else
                    ' When the index is not Kriging, coefficients are computed from these discrete
                    ' points and stored on the head initial condition before being read back into
                    ' spl_coeff.
                    PWP.DiscretePointsCoefficient(svDataSource.SystemType, Me, initCondition.PWP_SplineCoefficient)
                    spl_coeff = initCondition.PWP_SplineCoefficient
                End If
            End If
            'calculate pwp of mesh coordinates 2D or 3D
            If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' Non-3D systems evaluate one value per mesh coordinate. MeshCoordinates and
                ' MeshPointValues must have matching lengths, because values are written in place
                ' by index.
                For mVal = 0 To MeshPointValues.Count - 1
                    MeshPointValues(mVal) = PWP.CalculateValue_basedOn_DiscretePoints_and_SplineCoefficient(Me,
                                spl_coeff, MeshCoordinates(mVal).X, MeshCoordinates(mVal).Y)
                Next
            Else
                ' The loops walk grid cells rather than nodes, from 0 to count-2 on each axis.
                ' Each cell writes its lower corner, and cells on the last layer, row or column
                ' also write the far faces, so every node is filled once. With gridX 3, i runs 0
                ' and 1, and at i = 1 node 2 is filled as well.
                For k = 0 To Me.gridZ - 2
                    For j = 0 To Me.gridY - 2
                        For i = 0 To Me.gridX - 2
                            X1 = Me.xMin + xRange * i
                            X2 = Me.xMin + xRange * (i + 1)
                            Y1 = Me.yMin + yRange * j
                            Y2 = Me.yMin + yRange * (j + 1)
                            Z1 = Me.zMin + zRange * k
                            Z2 = Me.zMin + zRange * (k + 1)
                            Me.gridPointValues_3D(i, j, k) = PWP.CalculateValue_basedOn_DiscretePoints_and_SplineCoefficient(Me,
                                    spl_coeff, X1, Y1, Z1)
                            ' Top layer in Z: also fills the node one step up, because no cell
                            ' starts at index gridZ-1.
                            If k = Me.gridZ - 2 Then
                                Me.gridPointValues_3D(i, j, k + 1) = PWP.CalculateValue_basedOn_DiscretePoints_and_SplineCoefficient(Me,
                                   spl_coeff, X1, Y1, Z2)
                            End If
                            If j = Me.gridY - 2 Then
                                Me.gridPointValues_3D(i, j + 1, k) = PWP.CalculateValue_basedOn_DiscretePoints_and_SplineCoefficient(Me,
                                   spl_coeff, X1, Y2, Z1)
                            End If
                            If j = Me.gridY - 2 AndAlso k = Me.gridZ - 2 Then
                                Me.gridPointValues_3D(i, j + 1, k + 1) = PWP.CalculateValue_basedOn_DiscretePoints_and_SplineCoefficient(Me,
                                    spl_coeff, X1, Y2, Z2)
                            End If
                            If i = Me.gridX - 2 Then
                                Me.gridPointValues_3D(i + 1, j, k) = PWP.CalculateValue_basedOn_DiscretePoints_and_SplineCoefficient(Me,
                                    spl_coeff, X2, Y1, Z1)
                            End If
                            If i = Me.gridX - 2 AndAlso k = Me.gridZ - 2 Then
                                Me.gridPointValues_3D(i + 1, j, k + 1) = PWP.CalculateValue_basedOn_DiscretePoints_and_SplineCoefficient(Me,
                                    spl_coeff, X2, Y1, Z2)
                            End If
                            If i = Me.gridX - 2 AndAlso j = Me.gridY - 2 Then
                                Me.gridPointValues_3D(i + 1, j + 1, k) = PWP.CalculateValue_basedOn_DiscretePoints_and_SplineCoefficient(Me,
                                    spl_coeff, X2, Y2, Z1)
                            End If
                            ' Only the single last cell reaches the far corner node, at index
                            ' gridX-1, gridY-1, gridZ-1.
                            If i = Me.gridX - 2 AndAlso j = Me.gridY - 2 AndAlso k = Me.gridZ - 2 Then
                                Me.gridPointValues_3D(i + 1, j + 1, k + 1) = PWP.CalculateValue_basedOn_DiscretePoints_and_SplineCoefficient(Me,
                                    spl_coeff, X2, Y2, Z2)
                            End If
                        Next
                    Next
                Next
            End If

            ' The spline path reports success unconditionally. Failures can only come from the
            ' kriging routines.
            Return True
        End Function

        ''' <summary>
        ''' Kriges the point data onto the 2D mesh. Each vertex's Z is passed as the third value
        ''' while the mesh is evaluated by X and Y, so Z acts as the sampled quantity. It returns
        ''' False when the user declines, there are too few points, or the native code throws.
        ''' </summary>
        Private Function Interpolate_Kriging_2D(ui As Boolean, ByRef progressValue As Integer, ByRef isCancelled As Boolean) As Boolean
            ' Using ALL points with more than 200 vertices asks for confirmation even when ui is
            ' False. Any answer other than Yes aborts with False.
            If nVertex > 200 AndAlso kPointSelection = GeneralDEF.KRIGGING_POINT_SELECTION.ALL Then
                If MessageBox.Show("Warning! You have indicated that you wish to include ALL points. You have " & nVertex.ToString() & " points, which might take a very long time or run out of memory. Are you sure that you want to continue?",
                    "Kriging Options", MessageBoxButtons.YesNo,
                    MessageBoxIcon.Exclamation) <> DialogResult.Yes Then
                    Return False
                End If
            End If
            ' With fewer than two data points nothing is interpolated, and False is returned
            ' without a message.
            If nVertex < 2 Then
                Return False
            End If

            Try
                Dim NumXTicks As Integer = Me.gridX
                Dim NumYTicks As Integer = Me.gridY
                progressValue = 0
                ' The native kriging object is disposed on leaving the Using block, including on
                ' an exception or an early Return.
                Using myKriging As New NativeAlgorithms.Kriging3d(nVertex, DriftType, GeneralDEF.ToNative(Variogram), GeneralDEF.ToNative(kPointSelection))

                    myKriging.NumNearestPoints = kNumberOfPoints
                    myKriging.Range = Range
                    myKriging.Sill = Sill
                    myKriging.PointsRadius = kPointRadius
                    myKriging.PointsRadiusElevScale = RadiusElevScale
                    myKriging.PowerSlope = PowerSlope
                    myKriging.PowerExponent = PowerExponent
                    ' The variogram nugget is taken from the ZeroValue setting.
                    myKriging.Nugget = ZeroValue

                    For i As Integer = 0 To nVertex - 1
                        With pVertex(i)
                            myKriging.SetDataPoint(i, .X, .Y, .Z)
                        End With
                    Next

                    ' Cache is called after all data points are set and before any evaluation, so
                    ' the evaluations use the complete point set.
                    myKriging.Cache()


                    ' Results overwrite MeshPointValues in place, one per mesh coordinate.
                    For cnt As Integer = 0 To MeshCoordinates.Count - 1
                        MeshPointValues(cnt) = myKriging.CalculateSinglePoint(MeshCoordinates(cnt).X, MeshCoordinates(cnt).Y)
                    Next

                End Using

            Catch ex As Exception
                ' Errors are shown only in interactive mode. In both modes the caller receives
                ' False, and values already written to the mesh remain.
                If ui Then
                    MessageBox.Show(GlobalSettings.Language.Translate("KrigingCanNotContinuePleaseTryToSetDifferentKrigingParameters") & Environment.NewLine & Environment.NewLine & ex.ToString(), GlobalSettings.Language.Translate("TR_Kriging"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Kriges the point data onto every node of the 3D grid, using each vertex's X, Y, Z with
        ''' its pUw entry as the sampled value. pVertex and pUw must both hold nVertex entries, and
        ''' gridPointValues_3D must be at least gridX by gridY by gridZ.
        ''' </summary>
        Private Function Interpolate_Kriging_3D(ui As Boolean, ByRef progressValue As Integer, ByRef isCancelled As Boolean) As Boolean
            If nVertex > 200 AndAlso kPointSelection = GeneralDEF.KRIGGING_POINT_SELECTION.ALL Then
                If MessageBox.Show("Warning! You have indicated that you wish to include ALL points. You have " & nVertex.ToString() & " points, which might take a very long time or run out of memory. Are you sure that you want to continue?",
                    "Kriging Options", MessageBoxButtons.YesNo,
                    MessageBoxIcon.Exclamation) <> DialogResult.Yes Then
                    Return False
                End If
            End If
            If nVertex < 2 Then
                Return False
            End If

            Try
                Dim numX As Integer = Me.gridX
                Dim numY As Integer = Me.gridY
                Dim numZ As Integer = Me.gridZ

                progressValue = 0
                ' Four-value kriging is used here: three coordinates plus the sampled value.
                Using myKriging As New NativeAlgorithms.Kriging4d(nVertex, DriftType, GeneralDEF.ToNative(Variogram), GeneralDEF.ToNative(kPointSelection))

                    myKriging.NumNearestPoints = kNumberOfPoints
                    myKriging.Range = Range
                    myKriging.Sill = Sill
                    myKriging.PointsRadius = kPointRadius
                    myKriging.PointsRadiusElevScale = RadiusElevScale
                    myKriging.PowerSlope = PowerSlope
                    myKriging.PowerExponent = PowerExponent
                    myKriging.Nugget = ZeroValue

                    For i As Integer = 0 To nVertex - 1
                        With pVertex(i)
                            ' pUw is indexed in step with pVertex, so entry i is the value
                            ' measured at vertex i.
                            myKriging.SetDataPoint(i, .X, .Y, .Z, pUw(i))
                        End With
                    Next

                    myKriging.Cache()

                    ' Same node spacing as in CalculateGridPointValue, so kriged and spline grids
                    ' place nodes at identical coordinates.
                    Dim xRange As Double = (xMax - xMin) / (gridX - 1)
                    Dim yRange As Double = (yMax - yMin) / (gridY - 1)
                    Dim zRange As Double = (zMax - zMin) / (gridZ - 1)
                    For k = 0 To numZ - 1
                        For j = 0 To numY - 1
                            For i = 0 To numX - 1
                                ' Progress is the linear node index with X varying fastest. With
                                ' numX 10 and numY 5, node (i 2, j 3, k 1) reports 1*50 + 3*10 + 2
                                ' = 82.
                                progressValue = k * numX * numY + j * numX + i
                                ' Cancellation is polled before each node. Returning here leaves
                                ' the nodes already computed in the grid, and the others keep
                                ' their previous values.
                                If isCancelled Then
                                    Return False
                                End If
                                If ui Then
                                    ' In interactive mode, pumping the message queue lets the UI
                                    ' repaint progress and lets a cancel action set isCancelled
                                    ' during the loop.
                                    Application.DoEvents()
                                End If

                                ' Node coordinates are min + index × spacing on each axis, so
                                ' index 0 is the minimum and index count-1 is the maximum.
                                Me.gridPointValues_3D(i, j, k) = myKriging.CalculateSinglePoint(Me.xMin + i * xRange, Me.yMin + j * yRange, Me.zMin + k * zRange)

                            Next
                        Next
                    Next
                End Using

            Catch ex As Exception
                If ui Then
                    MessageBox.Show(GlobalSettings.Language.Translate("KrigingCanNotContinuePleaseTryToSetDifferentKrigingParameters") & Environment.NewLine & Environment.NewLine & ex.ToString(), GlobalSettings.Language.Translate("TR_Kriging"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return False
            End Try
            Return True
        End Function

    End Class


    ''' <summary>
    ''' A tension crack described by a main line plus optional upper and lower lines for
    ''' probabilistic location. drawCase 0, 1 and 2 select pVertex, pVertex_max and pVertex_min
    ''' respectively in the methods below.
    ''' </summary>
    <Serializable()>
    Public Class TensionCrack
        Public TensionOption As Constant.TENSION_OPTION
        Public Angle As Double
        Public PctFilled As Double
        Public Show As Boolean = True
        Public showTexture As Boolean = True
        Public Lock As Boolean = False

        Public LineStroke As CADDEF.LINE_STROKE
        Public LineKey As Integer = 203
        '---------------------

        Public nVertex As Integer
        <Xml.Serialization.XmlArray("Points"), Xml.Serialization.XmlArrayItem("Point")>
        Public pVertex() As SVCommon.Geometry.SIMPLE_2D_POINT_D

#Region " Probability Parameters for tension line location"
        ''' <summary>
        ''' The line location defaults to MEAN. The _max and _min point sets below are used together
        ''' with ProbLineLocation.
        ''' </summary>
        Public Location_Option As Constant.LINE_LOCATION_OPTION = Constant.LINE_LOCATION_OPTION.MEAN
        Public ProbLineLocation As ProbabilityParameters

        Public ProbWaterPercentage As ProbabilityParameters

        Public nVertex_max As Integer
        <Xml.Serialization.XmlArray("Points_max"), Xml.Serialization.XmlArrayItem("Point")>
        Public pVertex_max() As SVCommon.Geometry.SIMPLE_2D_POINT_D

        Public nVertex_min As Integer
        <Xml.Serialization.XmlArray("Points_min"), Xml.Serialization.XmlArrayItem("Point")>
        Public pVertex_min() As SVCommon.Geometry.SIMPLE_2D_POINT_D

#End Region

        ''' <summary>
        ''' Defaults: line option, 90 degree angle, empty crack, and a black dashed stroke of weight
        ''' 2.
        ''' </summary>
        Public Sub New()
            TensionOption = Constant.TENSION_OPTION.Line
            Angle = 90
            PctFilled = 0
            LineStroke = New CADDEF.LINE_STROKE()
            LineStroke.LineColor = Color.Black
            LineStroke.LineWeight = 2
            LineStroke.LineStyle = CADDEF.SYMENIA_LINE_STYLE.DASHED
        End Sub

        ''' <summary>
        ''' Replaces the chosen line's vertices with the n columns of points and then clips that
        ''' line to the model. n must not exceed the number of columns in points.
        ''' </summary>
        Public Sub AddOneLine(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal n As Integer, ByVal points(,) As Double, ByVal drawCase As Integer)
            Dim cnt As Integer
            ' A drawCase outside 0 to 2 resizes no array, and the assignments below then target no
            ' line.
            Select Case drawCase
                Case 0
                    nVertex = n
                    ReDim pVertex(nVertex - 1)
                Case 1
                    nVertex_max = n
                    ReDim pVertex_max(nVertex_max - 1)
                Case 2
                    nVertex_min = n
                    ReDim pVertex_min(nVertex_min - 1)
            End Select
            For cnt = 0 To n - 1
                Dim oneP As SVCommon.Geometry.SIMPLE_2D_POINT_D
                oneP.X = points(0, cnt)
                oneP.Y = points(1, cnt)
                oneP.SELECTED = False
                Select Case drawCase
                    Case 0
                        pVertex(cnt) = oneP
                    Case 1
                        pVertex_max(cnt) = oneP
                    Case 2
                        pVertex_min(cnt) = oneP
                End Select
            Next

            ' Clipping runs immediately, so the stored line never keeps points that were not
            ' filtered against the regions.
            TensionLineCutOff(svDataSource, drawCase)
        End Sub

        ''' <summary>
        ''' Rebuilds the selected line from its segments in order, keeping the parts inside model
        ''' regions plus boundary crossings. For example, A outside, B inside and C inside gives
        ''' [crossing of A-B, B, C], because later inside points are added only as segment ends.
        ''' With fewer than two points the line becomes empty.
        ''' </summary>
        Public Sub TensionLineCutOff(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal drawCase As Integer)
            Dim cnt, nPoint As Integer
            Dim aPoint, bPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Dim afPoint, bfPoint As Boolean
            Dim interesectionPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Dim regionKey As Integer
            Dim PostPoints As New List(Of SVCommon.Geometry.SIMPLE_2D_POINT_D)

            nPoint = 0
            Select Case drawCase
                Case 0
                    nPoint = nVertex
                Case 1
                    nPoint = nVertex_max
                Case 2
                    nPoint = nVertex_min
            End Select
            ' Segments run from cnt to cnt+1, so there are nPoint-1 segments.
            For cnt = 0 To nPoint - 2 'pVertex
                Select Case drawCase
                    Case 0
                        aPoint = pVertex(cnt)
                        bPoint = pVertex(cnt + 1)
                    Case 1
                        aPoint = pVertex_max(cnt)
                        bPoint = pVertex_max(cnt + 1)
                    Case 2
                        aPoint = pVertex_min(cnt)
                        bPoint = pVertex_min(cnt + 1)
                End Select
                ' Inside-tests for both segment ends decide which of the four cases below applies.
                afPoint = SYMENIAUtilities.Geometry.PointInsideRegions(svDataSource.SystemType, svDataSource.RegionInfoList, aPoint.X, aPoint.Y, -1, -1, False, False)
                bfPoint = SYMENIAUtilities.Geometry.PointInsideRegions(svDataSource.SystemType, svDataSource.RegionInfoList, bPoint.X, bPoint.Y, -1, -1, False, False)
                '1 node inside and 1 outside line
                If Not afPoint AndAlso bfPoint Then
                    ' Entering a region: the crossing point is added before the inside end.
                    interesectionPoint = SYMENIAUtilities.Geometry.LinePolygonIntersection_EvneRa(svDataSource, aPoint, bPoint, afPoint, bfPoint)
                    ' A returned (0,0) means no crossing and is not added.
                    If interesectionPoint.X <> 0 OrElse interesectionPoint.Y <> 0 Then PostPoints.Add(interesectionPoint)
                    PostPoints.Add(bPoint)
                    '2 nodes inside a region
                ElseIf afPoint AndAlso bfPoint Then
                    ' The start point is added only for the first segment. For later segments it
                    ' was already added as the previous segment's end.
                    If cnt = 0 Then
                        PostPoints.Add(aPoint)
                    End If
                    PostPoints.Add(bPoint)
                ElseIf afPoint AndAlso Not bfPoint Then
                    If cnt = 0 Then
                        PostPoints.Add(aPoint)
                    End If
                    ' Leaving a region: the inside start is kept, then the exit crossing. The
                    ' outside end is dropped.
                    interesectionPoint = SYMENIAUtilities.Geometry.LinePolygonIntersection_EvneRa(svDataSource, aPoint, bPoint, afPoint, bfPoint)
                    If interesectionPoint.X <> 0 OrElse interesectionPoint.Y <> 0 Then PostPoints.Add(interesectionPoint)
                ElseIf Not afPoint AndAlso Not bfPoint Then
                    'check if intersected with non marterial line
                    For regionKey = 0 To svDataSource.GroundSurfaceEdgeList.Count - 1
                        ' Ground surface entries are 1-based edge keys, hence the -1 when indexing
                        ' EdgeList.
                        Dim eKey As Integer = svDataSource.GroundSurfaceEdgeList(regionKey)
                        Dim aEdge As GeneralDEF.Edge = svDataSource.EdgeList(eKey - 1)
                        Dim x, y As Double
                        ' A segment with both ends outside every region still contributes any
                        ' points where it crosses a ground surface edge, one per crossed edge, in
                        ' edge-list order.
                        If SYMENIAUtilities.Geometry.LineLine2DIntersected(aPoint.X, aPoint.Y, bPoint.X, bPoint.Y, aEdge.Point1.X, aEdge.Point1.Y, aEdge.Point2.X, aEdge.Point2.Y, x, y, False, 0.0044) Then
                            PostPoints.Add(New SVCommon.Geometry.SIMPLE_2D_POINT_D(x, y))
                        End If

                    Next
                End If

            Next

            ' The filtered list replaces the line's array and count together, keeping nVertex*
            ' equal to the array length.
            Select Case drawCase
                Case 0
                    nVertex = PostPoints.Count
                    ReDim pVertex(nVertex - 1)
                    For cnt = 0 To nVertex - 1
                        pVertex(cnt) = PostPoints(cnt)
                    Next
                Case 1
                    nVertex_max = PostPoints.Count
                    ReDim pVertex_max(nVertex_max - 1)
                    For cnt = 0 To nVertex_max - 1
                        pVertex_max(cnt) = PostPoints(cnt)
                    Next
                Case 2
                    nVertex_min = PostPoints.Count
                    ReDim pVertex_min(nVertex_min - 1)
                    For cnt = 0 To nVertex_min - 1
                        pVertex_min(cnt) = PostPoints(cnt)
                    Next
            End Select
        End Sub


        ''' <summary>
        ''' Reports whether this crack carries usable probabilistic data.
        ''' </summary>
        Public Function Have_Prob_Parameters() As Boolean
            ' A line-type crack with location probability enabled needs all three lines non-empty.
            ' If any is empty the result is False, and the water-percentage check is not reached.
            If Me.TensionOption = Constant.TENSION_OPTION.Line AndAlso Me.ProbLineLocation IsNot Nothing AndAlso Me.ProbLineLocation.include Then
                Return Me.nVertex > 0 AndAlso Me.nVertex_min > 0 AndAlso Me.nVertex_max > 0
            ElseIf Me.ProbWaterPercentage IsNot Nothing AndAlso Me.ProbWaterPercentage.include Then
                Return True
            End If

            ' Nothing converts to False for a Boolean result, so a crack with no included
            ' distribution reports False.
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' A line segment from P1 to P2 with its display style. When blnApply is set, it also carries c
    ''' and phi values.
    ''' </summary>
    <Serializable()>
    Public Class SLICE_BOUNDARY
        Public Show As Boolean = True
        ''' <summary>
        ''' The selection state is not written to XML, so it is False after loading.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Selected As Boolean = False
        Public LineStroke As CADDEF.LINE_STROKE
        Public P1 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Public P2 As SVCommon.Geometry.SIMPLE_2D_POINT_D

#Region " "
        Public blnApply As Boolean = True
        Public c As Double
        Public phi As Double
#End Region


        ''' <summary>
        ''' Defaults to a black dashed stroke of weight 2, like the tension crack.
        ''' </summary>
        Public Sub New()
            LineStroke = New CADDEF.LINE_STROKE()
            LineStroke.LineColor = Color.Black
            LineStroke.LineWeight = 2
            LineStroke.LineStyle = CADDEF.SYMENIA_LINE_STYLE.DASHED
        End Sub

    End Class

    ''' <summary>
    ''' A named zone whose disturbance factor is read from a distance-to-factor curve.
    ''' </summary>
    <Serializable()>
    Public Class BLAST_DISTURBANCE_ZONE
        Public include As Boolean = True
        Public key As Integer = -1
        Public name As String = ""
        ''' <summary>
        ''' The UI geometry link is not serialized and must be set again after loading.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public boundaryEntity As SYMENIAEntities.GeometryNode 'only use for UI
        Public distance_vs_distFactor As New List(Of SVCommon.Geometry.Vector2d)

        ''' <summary>
        ''' The parameterless constructor is required by XML serialization.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal theName As String)
            Me.name = theName
        End Sub

        ''' <summary>
        ''' Linearly interpolates the factor at the given distance from the curve points.
        ''' </summary>
        Public Function GetDisturbanceFactorFromCurve(ByVal distance As Double) As Double
            Return SVCommon.Algorithms.Miscellaneous.Interpolate1DLinear(distance, distance_vs_distFactor)
        End Function
    End Class


    ''' <summary>
    ''' Side-function settings with a list of lambda values. The comments below give the meaning of
    ''' the function-type values.
    ''' </summary>
    <Serializable()>
    Public Class SIDE_FUNCTION_LAMDA
        Public SideFnType As Constant.SIDE_FUNCTION_TYPE
        '--SIDE_FUNCTION_LIST = 0 (Type in a user-defined function in the spreadsheet next to this option)
        '--SIDE_FUNCTION_TYPE.HALF_SINE = 1
        Public SlopeAngle As Double
        '---------------------

        Public nVertexFn As Integer = 2
        <Xml.Serialization.XmlArray("SideFn"), Xml.Serialization.XmlArrayItem("Point")>
        Public pVertexFn() As SVCommon.Geometry.SIMPLE_2D_POINT_D

        ''' <summary>
        ''' The lambda count is taken from the generation request rather than from the array length.
        ''' </summary>
        Public nVertexLamda As Integer
        <Xml.Serialization.XmlArray("Lamda"), Xml.Serialization.XmlArrayItem("Point")>
        Public pVertexLamda() As Double

        ''' <summary>
        ''' Defaults: half-sine type, 45 degree slope angle, and a flat function of 1 from X 0 to X
        ''' 1, followed by the default lambda series.
        ''' </summary>
        Public Sub New()
            ReDim pVertexFn(2)

            Me.SideFnType = Constant.SIDE_FUNCTION_TYPE.Half_sine
            Me.SlopeAngle = 45
            ' Only the first two entries are set, matching nVertexFn = 2.
            Me.pVertexFn(0) = New SVCommon.Geometry.SIMPLE_2D_POINT_D(0, 1)
            Me.pVertexFn(1) = New SVCommon.Geometry.SIMPLE_2D_POINT_D(1, 1)

            GenerateDefaultLamdaGLEValues()
        End Sub

        ''' <summary>
        ''' Default series: starts at -0.2 and steps by 0.2 for 12 values, which gives -0.2, 0.0,
        ''' 0.2 and so on up to 2.0.
        ''' </summary>
        Public Sub GenerateDefaultLamdaGLEValues()
            InitiallyGenerateLamda(-0.2, 0.2, 12)
        End Sub

        ''' <summary>
        ''' Fills an arithmetic series of number values beginning at startValue. number is converted
        ''' to Integer first, so a fractional count is rounded.
        ''' </summary>
        Public Sub InitiallyGenerateLamda(ByVal startValue As Double, ByVal interval As Double, ByVal number As Double)
            Me.nVertexLamda = CType(number, Integer)
            ' The array has nVertexLamda + 1 slots. Only the first nVertexLamda are filled by the
            ' loop below.
            ReDim pVertexLamda(nVertexLamda)

            Me.pVertexLamda(0) = startValue
            ' Each value is the previous one plus interval, so value id equals startValue + id ×
            ' interval, apart from floating-point accumulation.
            For id As Integer = 1 To Me.nVertexLamda - 1
                Me.pVertexLamda(id) = Me.pVertexLamda(id - 1) + interval
            Next
        End Sub

    End Class

    ''' <summary>
    ''' A piezometric line as an ordered vertex list with a blue dash-dot stroke.
    ''' </summary>
    <Serializable()>
    Public Class Piezometric_Line
        Public Show As Boolean = True
        Public Lock As Boolean = False
        '----------------------------------------

        <Xml.Serialization.XmlIgnore()>
        Public Selected As Boolean = False

#Region "Properties"
        Public nVertex As Integer
        <Xml.Serialization.XmlArray("Points"), Xml.Serialization.XmlArrayItem("P")>
        Public pVertex() As SVCommon.Geometry.SIMPLE_2D_POINT_D
#End Region

        Public LineStroke As CADDEF.LINE_STROKE

        Public Sub New()
            LineStroke = New CADDEF.LINE_STROKE()
            LineStroke.LineColor = Color.Blue
            LineStroke.LineWeight = 2
            LineStroke.LineStyle = CADDEF.SYMENIA_LINE_STYLE.DASH_DOT
        End Sub

        ''' <summary>
        ''' Replaces all vertices with the n columns of points, row 0 as X and row 1 as Y, and then
        ''' marks the line selected.
        ''' </summary>
        Public Sub AddOneLine(ByVal n As Integer, ByVal points(,) As Double)
            Dim cnt As Integer

            nVertex = n
            ReDim pVertex(nVertex - 1)
            For cnt = 0 To n - 1
                Dim oneP As SVCommon.Geometry.SIMPLE_2D_POINT_D
                oneP.X = points(0, cnt)
                oneP.Y = points(1, cnt)
                oneP.SELECTED = False
                pVertex(cnt) = oneP
            Next

            ' The newly added line is left selected. This flag is not serialized.
            Selected = True
        End Sub

    End Class


    ''' <summary>
    ''' A circular slip surface defined by three points, with a center, radius, end points and
    ''' angles. It can optionally be cut between two mid points.
    ''' </summary>
    <Serializable()>
    Public Class Circular_Surface
        Implements ICloneable
        Public Show As Boolean = True
        Public Lock As Boolean = False

        <Xml.Serialization.XmlIgnore()>
        Public Selected As Boolean = False

        '------------Properties------------
        Public CenterPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Public Radius As Double
        Public LeftPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Public RightPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D
        ''' <summary>
        ''' Always three points: the array is declared with indices 0 to 2.
        ''' </summary>
        Public nVertex As Integer = 3
        <Xml.Serialization.XmlArray("Points"), Xml.Serialization.XmlArrayItem("P")>
        Public pVertex(2) As SVCommon.Geometry.SIMPLE_2D_POINT_D

        '----------------------------------------

        Public AngleLeft As Double
        Public AngleRight As Double
        '-------------Cut Off--------------
        Public blnCut As Boolean = False
        Public midPoint1 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Public midPoint2 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Public AnglePoint1 As Double
        Public AnglePoint2 As Double
        '----------------------------------------

        Public LineTemplateKey As Integer = 402


        ''' <summary>
        ''' Copies the first three columns of points into the three vertices and selects the
        ''' surface. The center, radius and angles are not recomputed here.
        ''' </summary>
        Public Sub AddOneThreePointSurface(ByVal points(,) As Double)
            For cnt = 0 To 2
                Dim oneP As SVCommon.Geometry.SIMPLE_2D_POINT_D
                oneP.X = points(0, cnt)
                oneP.Y = points(1, cnt)
                oneP.SELECTED = False
                pVertex(cnt) = oneP
            Next

            Selected = True
        End Sub

        ''' <summary>
        ''' Computes the angles at which the left and right points lie on the circle about
        ''' CenterPoint. CenterPoint, LeftPoint and RightPoint must be set first.
        ''' </summary>
        Public Sub CalculateLeftAndRightAngles()
            EvneRa.S2D.Circle.CalculateCircleLineIntersectedAngles(CenterPoint.X, CenterPoint.Y, LeftPoint, RightPoint, AngleLeft, AngleRight)
            ' Cut angles are recomputed only when the cut is enabled, so AnglePoint1 and
            ' AnglePoint2 otherwise keep their last values.
            If blnCut Then EvneRa.S2D.Circle.CalculateCircleLineIntersectedAngles(CenterPoint.X, CenterPoint.Y, midPoint1, midPoint2, AnglePoint1, AnglePoint2)

        End Sub
        ''' <summary>
        ''' MemberwiseClone copies every field, but the copy would share the vertex array. A new
        ''' array is therefore allocated and filled, so that editing the clone's points leaves the
        ''' original unchanged.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim new_surface As Circular_Surface = CType(Me.MemberwiseClone(), Circular_Surface)
            'array copy
            ReDim new_surface.pVertex(Me.pVertex.Length - 1)
            Array.Copy(Me.pVertex, new_surface.pVertex, Me.pVertex.Length)

            new_surface.LineTemplateKey = Me.LineTemplateKey
            Return new_surface
        End Function
    End Class


    <Serializable()>
    Partial Public Class FullySpecified_Surface

        Public Show As Boolean = True
        <Xml.Serialization.XmlIgnore()>
        Public Selected As Boolean = False
        '------------Properties------------
        Public nVertex As Integer
        <Xml.Serialization.XmlArray("Points"), Xml.Serialization.XmlArrayItem("P")>
        Public pVertex() As SVCommon.Geometry.SIMPLE_2D_POINT_D

        Public LeftPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Public RightPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D
        '----------------------------------------
        Public LineTemplateKey As Integer = 402

        ''' <summary>
        ''' Builds a fresh surface and copies only the vertex count, vertices and end points. Other
        ''' fields, such as Show, Selected and LineTemplateKey, take their declared initial values
        ''' on the copy.
        ''' </summary>
        Public Function Clone() As FullySpecified_Surface
            Dim cnt As Integer
            Dim newSurface As New FullySpecified_Surface
            newSurface.nVertex = nVertex
            ' With nVertex 0 this creates an empty array, and the loop does not run.
            ReDim newSurface.pVertex(newSurface.nVertex - 1)
            For cnt = 0 To newSurface.nVertex - 1
                newSurface.pVertex(cnt) = pVertex(cnt)
            Next

            newSurface.LeftPoint = LeftPoint
            newSurface.RightPoint = RightPoint

            Return newSurface
        End Function

        ''' <summary>
        ''' Replaces all vertices with the n columns of points and selects the surface. LeftPoint
        ''' and RightPoint are left unchanged.
        ''' </summary>
        Public Sub AddOneSurface(ByVal n As Integer, ByVal points(,) As Double)
            Dim cnt As Integer

            nVertex = n
            ReDim pVertex(nVertex - 1)

            For cnt = 0 To n - 1
                Dim oneP As SVCommon.Geometry.SIMPLE_2D_POINT_D
                oneP.X = points(0, cnt)
                oneP.Y = points(1, cnt)
                oneP.SELECTED = False
                pVertex(cnt) = oneP
            Next

            Selected = True

        End Sub

    End Class


End Class
End Namespace
