Imports SYMENIA.NativeAlgorithms
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF
Namespace SVSFEModels
''' <summary>
''' Shared routines that turn water tables, piezometric lines and surfaces, or fitted point data
''' into pore water pressure at a point.
''' </summary>
Public Class PWP
    ''' <summary>
    '''  Calculating pore water pressure due to water table or piezoline elevation
    ''' </summary>
    ''' <param name="objSYMENIAModel">  EvneRa model </param>
    ''' <param name="x">            x coordinate of point to be calculated on pore water pressure </param>
    ''' <param name="y">            y coordinate of point to be calculated on pore water pressure </param>
    ''' <param name="regionIndex">  the region index of this point </param>
    ''' <param name="sngUWW">       Unit weight of water </param>
    ''' <returns>                   Pore water pressure </returns>
    Public Shared Function Calculate_PWP_BasedOn_WT_OR_PL(ByVal objSYMENIAModel As Model.LanroRenModel,
                                                          ByVal x As Double,
                                                          ByVal y As Double,
                                                          ByVal regionIndex As Integer,
                                                          ByVal RapidDrawdownStage As Constant.RAPID_DRAWDOWN_STAGES,
                                                          ByVal sngUWW As Double,
                                                          ByRef waterTableY As Double,
                                                          Optional ByRef blnNeedToReCalcualte As Boolean = True,
                                                          Optional ByVal stageIndex As Integer = 0,
                                                          Optional ByVal blnStaticWaterLevel As Boolean = False) As Single


        Dim aOneRegion As OneRegion

        Dim oneFeature As OneFeature = Nothing

        ' The static water level always comes from the first piezometric line. Without one the
        ' pressure is 0.
        If blnStaticWaterLevel = True Then
            If objSYMENIAModel.svFEModelDataSource.Piezoline2DInfoList.Count < 1 Then
                '//Now it comes to the default static water level. However, the current model doesn't have static water level
                Return 0
            Else
                oneFeature = CType(objSYMENIAModel.svFEModelDataSource.Piezoline2DInfoList.Item(0), OneFeature)
            End If
        Else

            If objSYMENIAModel.svFEModelDataSource.HasEvneRa OrElse (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP AndAlso objSYMENIAModel.svFEModelDataSource.HasSVSolid) Then

                If RapidDrawdownStage = Constant.RAPID_DRAWDOWN_STAGES.None _
                    OrElse RapidDrawdownStage = Constant.RAPID_DRAWDOWN_STAGES.First_Stage Then
                    '// If it is not rapid drawdown, use the firstStageSet, 
                    '//If it is rapid drawdown, use the firstStageSet to calculate the initial condition
                    If regionIndex < 0 OrElse regionIndex >= objSYMENIAModel.svFEModelDataSource.RegionInfoList.Count Then
                        Return 0
                    Else
                        aOneRegion = CType(objSYMENIAModel.svFEModelDataSource.RegionInfoList.Item(regionIndex), OneRegion)
                    End If

                    If objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP AndAlso objSYMENIAModel.svFEModelDataSource.HasSVSolid() Then
                        ' piezoTableNum and waterTableNum are 1-based, and 0 means no line is
                        ' assigned for the stage.
                        If aOneRegion.LayerStageSettings(0)(stageIndex).piezoTableNum > 0 Then '//Only check fluid response option to get the right piezo line
                            If stageIndex > 0 Then ' If the fluid setttings is like 2nd stage uses the 1st stage's fluid response settings.
                                ' When the previous stage names the same piezometric line, nothing
                                ' is computed. The flag is cleared and the 0 returned must not be
                                ' used as a pressure. Callers have to test blnNeedToReCalcualte
                                ' before reading the result.
                                If aOneRegion.LayerStageSettings(0)(stageIndex - 1).piezoTableNum = aOneRegion.LayerStageSettings(0)(stageIndex).piezoTableNum Then
                                    '//in this case, the first node along the GoverningSurface is used as reference node
                                    blnNeedToReCalcualte = False
                                    Return 0 '//It doesn't matter what the value is.
                                End If
                            End If

                            ' The counts are 1-based, so a number equal to Count is still valid.
                            ' Only larger numbers are rejected.
                            If aOneRegion.LayerStageSettings(0)(stageIndex).piezoTableNum > objSYMENIAModel.svFEModelDataSource.Piezoline2DInfoList.Count Then
                                Return 0
                            End If

                            ' Subtracting 1 turns the 1-based table number into a list index.
                            oneFeature = CType(objSYMENIAModel.svFEModelDataSource.Piezoline2DInfoList.Item(aOneRegion.LayerStageSettings(0)(stageIndex).piezoTableNum - 1), OneFeature)
                        Else
                            ' If this condition fails, no line is chosen and oneFeature stays
                            ' Nothing, so the result is 0.
                            If Not objSYMENIAModel.svFEModelDataSource.HasSVSolid OrElse objSYMENIAModel.svFEModelDataSource.HasSVFlux OrElse objSYMENIAModel.svFEModelDataSource.HasEvneRa Then
                                If aOneRegion.LayerStageSettings(0)(stageIndex).waterTableNum > 0 Then '//Only check fluid response option to get the right piezo line
                                    If stageIndex > 0 Then ' If the fluid setttings is like 2nd stage uses the 1st stage's fluid response settings.
                                        If aOneRegion.LayerStageSettings(0)(stageIndex - 1).waterTableNum = aOneRegion.LayerStageSettings(0)(stageIndex).waterTableNum Then
                                            '//in this case, the first node along the GoverningSurface is used as reference node
                                            blnNeedToReCalcualte = False
                                            Return 0 '//It doesn't matter what the value is.
                                        End If
                                    End If

                                    If aOneRegion.LayerStageSettings(0)(stageIndex).waterTableNum > objSYMENIAModel.svFEModelDataSource.WaterTable2DInfoList.Count Then
                                        Return 0
                                    End If
                                    oneFeature = CType(objSYMENIAModel.svFEModelDataSource.WaterTable2DInfoList.Item(aOneRegion.LayerStageSettings(0)(stageIndex).waterTableNum - 1), OneFeature)
                                    GoTo ProcessToCalculation
                                Else
                                    Return 0
                                End If
                            End If

                        End If
                    Else

                        Select Case aOneRegion.WaterPiezoType
                            Case GeneralDEF.PIEZOLINE_TYPE.NONE _
                                    : Return 0

                            Case GeneralDEF.PIEZOLINE_TYPE.PIEZO_LINE
                                ' WaterPiezoNumber is 1-based, so only numbers above Count are
                                ' rejected here.
                                If aOneRegion.WaterPiezoNumber > objSYMENIAModel.svFEModelDataSource.Piezoline2DInfoList.Count Then
                                    '//This situation is critical. Error should be popup.
                                    Return 0
                                End If
                                ' With SVSolid and no SVFlux, transient runs and solvers other
                                ' than GP take the region's own piezometric line.
                                If objSYMENIAModel.svFEModelDataSource.HasSVSolid() AndAlso Not objSYMENIAModel.svFEModelDataSource.HasSVFlux Then
                                    If objSYMENIAModel.svFEModelDataSource.TransientProblem OrElse objSYMENIAModel.SelectedSolver <> GlobalSettings.SOLVER.GP Then
                                        oneFeature = CType(objSYMENIAModel.svFEModelDataSource.Piezoline2DInfoList.Item(aOneRegion.WaterPiezoNumber - 1), OneFeature)
                                        GoTo ProcessToCalculation

                                    Else
                                        ' For SVSolid without SVFlux under a steady GP run, the
                                        ' first piezometric line is always used, whatever
                                        ' WaterPiezoNumber the region names.
                                        oneFeature = CType(objSYMENIAModel.svFEModelDataSource.Piezoline2DInfoList.Item(0), OneFeature)
                                        GoTo ProcessToCalculation
                                    End If
                                End If

                                oneFeature = CType(objSYMENIAModel.svFEModelDataSource.Piezoline2DInfoList.Item(aOneRegion.WaterPiezoNumber - 1), OneFeature)
                                GoTo ProcessToCalculation

                            Case Else
                                ' If this condition fails, oneFeature stays Nothing and the
                                ' pressure comes out as 0.
                                If Not objSYMENIAModel.svFEModelDataSource.HasSVSolid OrElse objSYMENIAModel.svFEModelDataSource.HasSVFlux OrElse objSYMENIAModel.svFEModelDataSource.HasEvneRa Then
                                    If aOneRegion.WaterPiezoNumber > objSYMENIAModel.svFEModelDataSource.WaterTable2DInfoList.Count Then
                                        '//This situation is critical. Error should be popup.
                                        Return 0
                                    End If

                                    oneFeature = CType(objSYMENIAModel.svFEModelDataSource.WaterTable2DInfoList.Item(aOneRegion.WaterPiezoNumber - 1), OneFeature)
                                    GoTo ProcessToCalculation
                                End If

                        End Select

                    End If

                ElseIf (RapidDrawdownStage = Constant.RAPID_DRAWDOWN_STAGES.Second_Stage OrElse _
                        RapidDrawdownStage = Constant.RAPID_DRAWDOWN_STAGES.Third_Stage) Then

                    ' The second and third drawdown stages use the first final water table for
                    ' every region. regionIndex is not consulted on this path.
                    oneFeature = CType(objSYMENIAModel.svFEModelDataSource.WaterTable2DInfoList_Final.Item(0), OneFeature)
                End If

            Else
                ' Outside the EvneRa and GP-with-SVSolid cases, the first water table is used if
                ' one exists. Otherwise oneFeature stays Nothing and the result is 0.
                If objSYMENIAModel.svFEModelDataSource.WaterTable2DInfoList.Count > 0 Then
                    oneFeature = CType(objSYMENIAModel.svFEModelDataSource.WaterTable2DInfoList.Item(0), OneFeature)
                End If
            End If

        End If

' Reached both by GoTo and by falling through the branches above. oneFeature is Nothing when no
' line was chosen.
ProcessToCalculation:

        If oneFeature Is Nothing Then Return 0

        ' The lookup writes the line elevation at x into waterTableY. If x is outside the line's
        ' horizontal extent, 0 is returned and waterTableY is not updated.
        If TopLeftY_From_oneFeature(x, oneFeature, waterTableY) = True Then
            ' Points below the line get positive pressure and points above it get negative
            ' pressure. For example, a line at 10, y = 7 and sngUWW = 9.81 give 29.43.
            Return CType((waterTableY - y) * sngUWW, Single)
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    '''  Calculating pore water pressure due to water table or piezoline elevation
    ''' </summary>
    ''' <param name="objSYMENIAModel">  EvneRa model </param>
    ''' <param name="x">            x coordinate of point to be calculated on pore water pressure </param>
    ''' <param name="y">            y coordinate of point to be calculated on pore water pressure </param>
    ''' <param name="regionIndex">  the region index of this point </param>
    ''' <param name="sngUWW">       Unit weight of water </param>
    ''' <returns>                   Pore water pressure </returns>
    Public Shared Function Calculate_PWP_BasedOn_WT_OR_PL_3D(ByVal objSYMENIAModel As Model.LanroRenModel,
                                                          ByVal x As Double,
                                                          ByVal y As Double,
                                                          ByVal z As Double,
                                                          ByVal regionIndex As Integer,
                                                          ByVal baseSoilSurfaceIndex As Integer,
                                                          ByVal sngUWW As Single,
                                                          Optional ByRef blnNeedToReCalculate As Boolean = True,
                                                          Optional ByVal stageIndex As Integer = 0,
                                                          Optional ByVal blnStaticWaterLevel As Boolean = False) As Single


        Dim aOneRegion As OneRegion

        Dim blnCalculateForEvneRaGpSvSolid As Boolean
        Dim blnCalculateForOther As Boolean
        ' regionIndex is not range-checked here, unlike the 2D method. An out-of-range value fails
        ' at this lookup.
        aOneRegion = CType(objSYMENIAModel.svFEModelDataSource.RegionInfoList(regionIndex), OneRegion)
        ' Whatever the name says, this is True only when the running software is not EVNERA and
        ' the GP solver is selected. Every other case goes to the layer-based branch.
        blnCalculateForEvneRaGpSvSolid = (GlobalSettings.SoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.EVNERA) AndAlso objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP
        blnCalculateForOther = Not blnCalculateForEvneRaGpSvSolid

        Dim intPiezoIndex As Integer = -1

        Dim aGeometryNode As SYMENIA.SYMENIAEntities.GeometryNode
        Dim groundY As GeneralDEF.GRID_Z
        Dim blnForceReCalculate As Boolean

        If blnStaticWaterLevel = True Then
            ' The static water level always uses the first piezometric surface.
            intPiezoIndex = 0

            aGeometryNode = CType(objSYMENIAModel.svFEModelDataSource.PiezometricSurfaces(intPiezoIndex), Global.SYMENIA.SYMENIAEntities.GeometryNode)
            groundY = objSYMENIAModel.svFEModelDataSource.GetElevationForOnePointAtOneSurface(aGeometryNode, objSYMENIAModel.svFEModelDataSource.Piezometric3DInfoList(intPiezoIndex).SurfaceConstant, x, y, 0.0, blnForceReCalculate)


        Else

            If blnCalculateForEvneRaGpSvSolid Then
                If aOneRegion.LayerStageSettings(baseSoilSurfaceIndex)(stageIndex).piezoTableNum > 0 Then '//Only check fluid response option to get the right piezo line
                    If stageIndex >= 1 Then ' If the fluid setttings is like 2nd stage uses the 1st stage's fluid response settings.
                        ' Same stage-reuse rule as the 2D method. If the previous stage used the
                        ' same piezometric surface, blnNeedToReCalculate is cleared and the
                        ' returned 0 carries no meaning.
                        If aOneRegion.LayerStageSettings(baseSoilSurfaceIndex)(stageIndex - 1).piezoTableNum = aOneRegion.LayerStageSettings(baseSoilSurfaceIndex)(stageIndex).piezoTableNum Then
                            '//in this case, the first node along the GoverningSurface is used as reference node
                            blnNeedToReCalculate = False
                            Return 0 '//It doesn't matter what the value is.
                        End If
                    End If

                    If aOneRegion.LayerStageSettings(baseSoilSurfaceIndex)(stageIndex).piezoTableNum > objSYMENIAModel.svFEModelDataSource.Piezometric3DInfoList.Count Then
                        Return 0
                    End If

                    intPiezoIndex = aOneRegion.LayerStageSettings(baseSoilSurfaceIndex)(stageIndex).piezoTableNum - 1
                    aGeometryNode = CType(objSYMENIAModel.svFEModelDataSource.PiezometricSurfaces(intPiezoIndex), Global.SYMENIA.SYMENIAEntities.GeometryNode)
                    groundY = objSYMENIAModel.svFEModelDataSource.GetElevationForOnePointAtOneSurface(aGeometryNode, objSYMENIAModel.svFEModelDataSource.Piezometric3DInfoList(intPiezoIndex).SurfaceConstant, x, y, 0.0, blnForceReCalculate)
                Else
                    If Not objSYMENIAModel.svFEModelDataSource.HasSVSolid OrElse objSYMENIAModel.svFEModelDataSource.HasSVFlux OrElse objSYMENIAModel.svFEModelDataSource.HasEvneRa Then
                        If aOneRegion.LayerStageSettings(baseSoilSurfaceIndex)(stageIndex).waterTableNum > 0 Then '//Only check fluid response option to get the right piezo line
                            If stageIndex >= 1 Then ' If the fluid setttings is like 2nd stage uses the 1st stage's fluid response settings.
                                If aOneRegion.LayerStageSettings(baseSoilSurfaceIndex)(stageIndex - 1).waterTableNum = aOneRegion.LayerStageSettings(baseSoilSurfaceIndex)(stageIndex).waterTableNum Then
                                    blnNeedToReCalculate = False
                                    Return 0 '//It doesn't matter what the value is.
                                End If
                            End If

                            If aOneRegion.LayerStageSettings(baseSoilSurfaceIndex)(stageIndex).waterTableNum > objSYMENIAModel.svFEModelDataSource.WaterTable3DInfoList.Count Then
                                Return 0
                            End If

                            intPiezoIndex = aOneRegion.LayerStageSettings(baseSoilSurfaceIndex)(stageIndex).waterTableNum - 1
                            aGeometryNode = CType(objSYMENIAModel.svFEModelDataSource.WaterTableEntities(intPiezoIndex), Global.SYMENIA.SYMENIAEntities.GeometryNode)
                            groundY = objSYMENIAModel.svFEModelDataSource.GetElevationForOnePointAtOneSurface(aGeometryNode, objSYMENIAModel.svFEModelDataSource.WaterTable3DInfoList(intPiezoIndex).SurfaceConstant, x, y, 0.0, blnForceReCalculate)

                        Else
                            Return 0
                        End If
                    Else
                        Return 0
                    End If
                End If

            ElseIf (blnCalculateForOther) Then
                ' A missing layer list, index -1 or an index beyond the list skips this branch
                ' without failing.
                If aOneRegion.RegionLayer_WaterPiezoType IsNot Nothing AndAlso baseSoilSurfaceIndex <> -1 AndAlso
                        aOneRegion.RegionLayer_WaterPiezoType.Count > baseSoilSurfaceIndex AndAlso
                        aOneRegion.RegionLayer_WaterPiezoType(baseSoilSurfaceIndex) = GeneralDEF.PIEZOLINE_TYPE.PIEZO_LINE Then
                    ' The layer's piezometric number is 1-based.
                    intPiezoIndex = aOneRegion.RegionLayer_WaterPiezoNumber(baseSoilSurfaceIndex) - 1

                    aGeometryNode = CType(objSYMENIAModel.svFEModelDataSource.PiezometricSurfaces(intPiezoIndex), Global.SYMENIA.SYMENIAEntities.GeometryNode)
                    groundY = objSYMENIAModel.svFEModelDataSource.GetElevationForOnePointAtOneSurface(aGeometryNode, objSYMENIAModel.svFEModelDataSource.Piezometric3DInfoList(intPiezoIndex).SurfaceConstant, x, y, 0.0, blnForceReCalculate)
                ElseIf Not objSYMENIAModel.svFEModelDataSource.HasSVSolid OrElse objSYMENIAModel.svFEModelDataSource.HasSVFlux OrElse objSYMENIAModel.svFEModelDataSource.HasEvneRa Then
                    If aOneRegion.RegionLayer_WaterPiezoType IsNot Nothing AndAlso baseSoilSurfaceIndex <> -1 AndAlso
                        aOneRegion.RegionLayer_WaterPiezoType.Count > baseSoilSurfaceIndex AndAlso
                        aOneRegion.RegionLayer_WaterPiezoType(baseSoilSurfaceIndex) = GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE Then
                        ' The layer's water table number is 1-based.
                        intPiezoIndex = aOneRegion.RegionLayer_WaterPiezoNumber(baseSoilSurfaceIndex) - 1
                        aGeometryNode = CType(objSYMENIAModel.svFEModelDataSource.WaterTableEntities(intPiezoIndex), Global.SYMENIA.SYMENIAEntities.GeometryNode)
                        groundY = objSYMENIAModel.svFEModelDataSource.GetElevationForOnePointAtOneSurface(aGeometryNode, objSYMENIAModel.svFEModelDataSource.WaterTable3DInfoList(intPiezoIndex).SurfaceConstant, x, y, 0.0, blnForceReCalculate)
                    End If
                End If
            End If
        End If
ProcessToCalculation:

        ' intPiezoIndex stays -1 when no surface was chosen. In that case the isSet check is
        ' skipped and groundY is used as declared.
        If intPiezoIndex <> -1 Then
            ' isSet = 0 means the surface gave no elevation at (x, y), so the pressure is taken as
            ' 0.
            If groundY.isSet = 0 Then
                Return 0
            End If
        End If

        ' Here z is the vertical coordinate. For example, a surface at 12, z = 9 and sngUWW = 9.81
        ' give 29.43. A point above the surface gets a negative value.
        Return CType((groundY.Z - z) * sngUWW, Single)

    End Function


    ''' <summary>
    ''' Get the elevation of the water table or piezometric line at the horizontal position x.
    ''' </summary>
    ''' <param name="x">the horizontal coordinate of the point</param>
    ''' <param name="aWatertable">the water table or piezometric line</param>
    ''' <param name="TopY">the elevation of the line at x</param>
    ''' <returns>True if x lies within the line's horizontal extent</returns>
    Public Shared Function TopLeftY_From_oneFeature(ByVal x As Double, ByVal aWatertable As OneFeature, ByRef TopY As Double) As Boolean
        Dim i As Integer
        Dim v1, v2 As OneRegionPoint

        ' Segments are scanned in vertex order and the first one spanning x wins. With fewer than
        ' two vertices the loop does not run, and False is returned with TopY untouched.
        For i = 0 To aWatertable.Polyline.nVertex - 2
            v1 = aWatertable.Polyline.pVertex(i)
            v2 = aWatertable.Polyline.pVertex(i + 1)
            If x >= Math.Min(v1.X, v2.X) AndAlso x <= Math.Max(v1.X, v2.X) Then
                ' For a vertical segment, interpolation would divide by about zero, so the higher
                ' end is taken.
                If Math.Abs(v2.X - v1.X) < Constant.EqualLimit Then
                    TopY = Math.Max(v2.Y, v1.Y)
                Else
                    ' Linear interpolation along the segment. For example, vertices (0, 10) and
                    ' (10, 20) at x = 4 give 14.
                    TopY = v1.Y + (x - v1.X) * (v2.Y - v1.Y) / (v2.X - v1.X)
                End If

                Return True
            End If
        Next i

        Return False

    End Function

    ''' <summary>
    ''' Currently just work for planar section, and left to right travel direction
    ''' </summary>
    ''' <param name="dblX">x coordinate of point to be calculated on pWP</param>
    ''' <param name="dblY">y coordinate of point to be calculated on pWP</param>
    ''' <param name="aFeature">pWP line</param>
    ''' <returns>
    ''' pressure head at the point if the line covers its x coordinate, otherwise 0
    ''' </returns>
    Public Shared Function GetHPFromDeformedPZLine(dblX As Double, dblY As Double, aFeature As OneFeature) As Double
        Dim dblTopY As Double
        If TopLeftY_From_oneFeature(dblX, aFeature, dblTopY) = True Then
            ' Pressure head is the line elevation minus the point elevation. For example, a line
            ' at 15 and dblY = 11 give 4, and points the line does not cover give 0.
            Return dblTopY - dblY
        Else
            Return 0
        End If

    End Function

    Public Shared Function LoadOneFeatureFromDeformedStaticHPMap(ByVal DeformedStaticHPMap As Dictionary(Of Double, SVSFEModels.OneFeature), ByVal dblTime As Double, ByRef aFeature As SVSFEModels.OneFeature) As Boolean
        ' Lookups round the time to 6 decimals. Keys must be stored rounded the same way or the
        ' lookup misses.
        Dim key As Double = Math.Round(dblTime, 6)
        If DeformedStaticHPMap.TryGetValue(key, aFeature) Then
            Return True
        Else
            ' On a miss, the caller's feature is replaced by a new empty one and False is
            ' returned.
            aFeature = New SVSFEModels.OneFeature
            Return False
        End If
    End Function
    Public Shared Function ApplySuctionOption(ByVal theIC As SYMENIAInitialConditions.INITIAL_CONDITIONS, ByRef u As Double) As Boolean
        ' Suction is the negated pressure. For example, u = -150 and Max_Suction = 100 give u =
        ' -100 with constant_suction_above_max, or u = 0 with zero_suction_above_max.
        Dim dblChangeU As Double = -u
        Select Case theIC.Suction_Option
            Case SYMENIAInitialConditions.SUCTION_OPTIONS.constant_suction_above_max
                If dblChangeU > theIC.Max_Suction Then
                    dblChangeU = theIC.Max_Suction
                End If
            Case SYMENIAInitialConditions.SUCTION_OPTIONS.zero_suction_above_max
                If dblChangeU > theIC.Max_Suction Then
                    dblChangeU = 0
                End If
            ' no_maximum and any other option leave u as it was. The method always returns True.
            Case SYMENIAInitialConditions.SUCTION_OPTIONS.no_maximum

            Case Else

        End Select
        u = -dblChangeU
        Return True
    End Function

    ''' <summary>
    ''' Calculate the fitting function value of all points in disretePoints so it can be used to get the value of other point 10 times granularistically faster
    ''' </summary>
    ''' <param name="DiscretePoints">collection of all the pairs of (x, parameterName, Value) </param>
    Public Shared Sub DiscretePointsCoefficient(ByVal systemType As GeneralDEF.SYSTEM_TYPE, ByVal DiscretePoints As Slope_DEF.DiscretePoints, ByRef PWP_SplineCoefficient As Slope_DEF.SPLINE_COEFFICIENT)

        ' With fewer than two points no fit is made. abn = 0 makes later evaluation return 0.
        If DiscretePoints Is Nothing OrElse DiscretePoints.nVertex <= 1 Then
            PWP_SplineCoefficient.abn = 0
            Exit Sub
        End If
        '
        Dim polynomialOrder As Integer
        ' polynomialOrder is the count of polynomial terms: 1, x and y in 2D, plus z in 3D.
        If systemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            polynomialOrder = 4
        Else
            polynomialOrder = 3
        End If

        ' Curve Fitting
        ' Set up matrix; set control number; this number always less or equal to 2500 by RBF theory
        Dim nContr As Integer

        ' It must not exceed 2500
        nContr = Math.Min(DiscretePoints.nVertex, 2500)

        ' Define arrays
        Dim ind As Integer
        Dim x(nContr - 1) As Double
        Dim y(nContr - 1) As Double
        Dim z(nContr - 1) As Double
        Dim Qf(nContr - 1 + polynomialOrder) As Double

        ' Collection to arrays
        For ind = 0 To nContr - 1
            x(ind) = DiscretePoints.pVertex(ind).X
            y(ind) = DiscretePoints.pVertex(ind).Y
            ' In 3D the fitted value comes from pUw. In 2D it is the point's Z.
            If systemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                z(ind) = DiscretePoints.pVertex(ind).Z
                Qf(ind) = DiscretePoints.pUw(ind)
            Else
                Qf(ind) = DiscretePoints.pVertex(ind).Z
            End If
        Next ind

        ' Set right-hand
        Qf(nContr - 1 + 1) = 0.0
        Qf(nContr - 1 + 2) = 0.0
        Qf(nContr - 1 + 3) = 0.0
        If systemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            Qf(nContr - 1 + 4) = 0.0
        End If

        ' update A
        Dim i, j As Integer
        Dim r, w As Double
        Dim a(,) As Double
        ReDim a(nContr - 1 + polynomialOrder, nContr - 1 + polynomialOrder)

        For i = 0 To nContr - 1
            For j = 0 To nContr - 1
                If systemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    r = Math.Sqrt((x(i) - x(j)) ^ 2 + (y(i) - y(j)) ^ 2 + (z(i) - z(j)) ^ 2)

                Else
                    r = Math.Sqrt((x(i) - x(j)) ^ 2 + (y(i) - y(j)) ^ 2)
                End If

                If r <> 0 Then
                    ' Thin plate spline kernel r² ln r. For example, r = 2 gives 4 × ln 2 ≈ 2.77.
                    ' At r = 0 its limit, 0, is used.
                    w = r * r * Math.Log(r)
                Else
                    '// In order to return a defined value
                    w = 0
                End If


                a(i, j) = w
            Next j

            ' Each point row ends with the polynomial terms 1, x, y and, in 3D, z.
            a(i, nContr - 1 + 1) = 1.0
            a(i, nContr - 1 + 2) = x(i)
            a(i, nContr - 1 + 3) = y(i)
            If systemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                a(i, nContr - 1 + 4) = z(i)
            End If
        Next i

        For i = nContr To nContr - 1 + polynomialOrder
            For j = 0 To nContr - 1 + polynomialOrder
                a(i, j) = a(j, i)
            Next j
            For j = i To nContr - 1 + polynomialOrder
                a(i, j) = 0.0
            Next j
        Next i

        ' Solve the linear simultaneous equations
        Dim indx() As Integer
        Dim d As Double

        ReDim indx(nContr - 1 + polynomialOrder)
        ' Slow routine

        Call Algorithms.LinearAlgebra.MatLUd(a, indx, d)

        'Slow routine
        Call Algorithms.LinearAlgebra.MatLUSolved(a, indx, Qf)

        ' MatLUd factors the matrix in place and MatLUSolved overwrites Qf with the solution. So a
        ' holds LU factors, not the original matrix. b holds one weight per control point followed
        ' by the polynomial coefficients.
        PWP_SplineCoefficient.a = a
        PWP_SplineCoefficient.b = Qf
        ' abn is the number of control points. The evaluators use it to find the polynomial
        ' coefficients at the end of b, and a value below 1 makes them return 0.
        PWP_SplineCoefficient.abn = nContr
    End Sub


    ''' <summary>
    ''' User defined value in a certain region
    ''' </summary>
    ''' <param name="theICPWP">initial conditional pore water sturct data</param>
    ''' <param name="discretePoints">discrete points on the ground surface to deterimin if the point is above the ground surface</param>
    ''' <param name="newK">the kriging parameter to calculate the value of certain point</param>
    ''' <param name="svDataSource">the symenia data struct and it has a infomation to determian the unit conversion</param>
    ''' <param name="samplePointX">the x coordinate value of this point</param>
    ''' <param name="samplePointY">the vertical coordinate value of this point</param>
    Public Shared Function CalculatePWP_2D_basedOn_DiscretePoints_and_Kriging(ByVal theICPWP As SYMENIAInitialConditions.INITIAL_CONDITIONS,
                                                                      ByVal discretePoints As Slope_DEF.DiscretePoints,
                                                                      ByRef newK As Kriging3d,
                                                                      ByVal svDataSource As SYMENIAFrontEndModelSource,
                                                                      ByVal samplePointX As Double,
                                                                      ByVal samplePointY As Double) As Single
        Dim v As Single = Single.NaN


        Select Case theICPWP.ICType
            Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.KRIGING, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.KRIGING_VERSION_2
                v = CType(newK.CalculateSinglePoint(samplePointX, samplePointY), Single)
                Select Case theICPWP.ICVariable
                    Case SYMENIAInitialConditions.IC_VARIABLE.HEAD
                        ' HEAD is converted from total head to pressure by subtracting the point
                        ' elevation and multiplying by ModelSettings(UnitType). PRESSUREHEAD is
                        ' only scaled.
                        Return (v - samplePointY) * svDataSource.GlobalModelSettings.ModelSettings(svDataSource.GlobalModelSettings.UnitType)
                    Case SYMENIAInitialConditions.IC_VARIABLE.PRESSUREHEAD
                        Return v * svDataSource.GlobalModelSettings.ModelSettings(svDataSource.GlobalModelSettings.UnitType)
                    Case SYMENIAInitialConditions.IC_VARIABLE.PWP
                        ' PWP and suction values are returned as interpolated, with no sign
                        ' change.
                        Return v
                    Case SYMENIAInitialConditions.IC_VARIABLE.SUCTION
                        Return v
                End Select
            Case Else
                Throw New System.Exception("Unsupported PWP IC type for this function")
        End Select

        ' An ICVariable not listed above gives NaN here, whereas the 3D version throws.
        Return Single.NaN
    End Function
    ''' <summary>
    ''' User defined value in a certain region
    ''' </summary>
    ''' <param name="theICPWP">initial conditional pore water sturct data</param>
    ''' <param name="discretePoints">discrete points on the ground surface to deterimin if the point is above the ground surface</param>
    ''' <param name="newK">the kriging parameter to calculate the value of certain point</param>
    ''' <param name="svDataSource">the symenia data struct and it has a infomation to determian the unit conversion</param>
    ''' <param name="samplePointX">the x coordinate value of this point</param>
    ''' <param name="samplePointY">the Y (Vertical) coordinate value of this point</param>
    ''' <param name="samplePointZ">the Z (depth value)coordinate value of this point</param>
    Public Shared Function CalculatePWP_3D_basedOn_DiscretePoints_and_Kriging(ByVal theICPWP As SYMENIAInitialConditions.INITIAL_CONDITIONS,
                                                                      ByVal discretePoints As Slope_DEF.DiscretePoints,
                                                                      ByRef newK As Kriging4d,
                                                                      ByVal svDataSource As SYMENIAFrontEndModelSource,
                                                                      ByVal samplePointX As Double,
                                                                      ByVal samplePointY As Double,
                                                                      ByVal samplePointZ As Double) As Single

        Dim v As Single = Single.NaN

        Select Case theICPWP.ICType
            Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.KRIGING, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.KRIGING_VERSION_2
                v = CType(newK.CalculateSinglePoint(samplePointX, samplePointY, samplePointZ), Single)
                Select Case theICPWP.ICVariable
                    Case SYMENIAInitialConditions.IC_VARIABLE.HEAD
                        ' In 3D the elevation used for HEAD is samplePointZ, not samplePointY.
                        Return (v - samplePointZ) * svDataSource.GlobalModelSettings.ModelSettings(svDataSource.GlobalModelSettings.UnitType)
                    Case SYMENIAInitialConditions.IC_VARIABLE.PRESSUREHEAD
                        Return v * svDataSource.GlobalModelSettings.ModelSettings(svDataSource.GlobalModelSettings.UnitType)
                    Case SYMENIAInitialConditions.IC_VARIABLE.PWP
                        Return v
                    Case SYMENIAInitialConditions.IC_VARIABLE.SUCTION
                        Return v
                    Case Else
                        Throw New System.Exception("Unsupported PWP IC type for this function")
                End Select
            Case Else
                Throw New System.Exception("Unsupported PWP IC type for this function")
        End Select
    End Function

    ''' <summary>
    ''' User defined value in a certain region
    ''' </summary>
    ''' <param name="theICPWP">initial conditional pore water sturct data</param>
    ''' <param name="discretePoints">discrete points on the ground surface to deterimin if the point is above the ground surface</param>
    ''' <param name="SplineCoefficient">the calculated coefficient of this certain region on the vertices (ground surface) to determin if the point is above the ground surface</param>
    ''' <param name="svDataSource">the symenia data struct and it has a infomation to determian the unit conversion</param>
    ''' <param name="samplePointX">the x coordinate value of this point</param>
    ''' <param name="samplePointY">the vertical coordinate value of this point</param>
    Public Shared Function CalculatePWP_2D_basedOn_DiscretePoints_and_SplineCoefficient(ByVal theICPWP As SYMENIAInitialConditions.INITIAL_CONDITIONS,
                                                                      ByVal discretePoints As Slope_DEF.DiscretePoints,
                                                                      ByRef SplineCoefficient As Slope_DEF.SPLINE_COEFFICIENT,
                                                                      ByVal svDataSource As SYMENIAFrontEndModelSource,
                                                                      ByVal samplePointX As Double,
                                                                      ByVal samplePointY As Double) As Double
        ' The 2D case passes 0 for z. The helper ignores z when the system type is not 3D.
        Return CalculatePWP_basedOn_DiscretePoints_and_SplineCoefficientHelper(theICPWP,
                                                                      discretePoints,
                                                                      SplineCoefficient,
                                                                      svDataSource,
                                                                      samplePointX,
                                                                      samplePointY,
                                                                      0)

    End Function

    Public Shared Function CalculatePWP_3D_basedOn_DiscretePoints_and_SplineCoefficient(ByVal theICPWP As SYMENIAInitialConditions.INITIAL_CONDITIONS,
                                                                      ByVal discretePoints As Slope_DEF.DiscretePoints,
                                                                      ByRef SplineCoefficient As Slope_DEF.SPLINE_COEFFICIENT,
                                                                      ByVal svDataSource As SYMENIAFrontEndModelSource,
                                                                      ByVal samplePointX As Double,
                                                                      ByVal samplePointY As Double,
                                                                      ByVal samplePointZ As Double) As Double
        Return CalculatePWP_basedOn_DiscretePoints_and_SplineCoefficientHelper(theICPWP,
                                                                              discretePoints,
                                                                              SplineCoefficient,
                                                                              svDataSource,
                                                                              samplePointX,
                                                                              samplePointY,
                                                                              samplePointZ)

    End Function

    Private Shared Function CalculatePWP_basedOn_DiscretePoints_and_SplineCoefficientHelper(ByVal theICPWP As SYMENIAInitialConditions.INITIAL_CONDITIONS,
                                                                      ByVal discretePoints As Slope_DEF.DiscretePoints,
                                                                      ByRef SplineCoefficient As Slope_DEF.SPLINE_COEFFICIENT,
                                                                      ByVal svDataSource As SYMENIAFrontEndModelSource,
                                                                      ByVal samplePointX As Double,
                                                                      ByVal samplePointY As Double,
                                                                      ByVal samplePointZ As Double) As Double
        Dim v As Double = Double.NaN

        Select Case theICPWP.ICType
            Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.KRIGING, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.KRIGING_VERSION_2
                ' The fit is done lazily. Because SplineCoefficient is ByRef, the coefficients
                ' stay with the caller and later calls reuse them.
                If SplineCoefficient.abn < 1 Then
                    PWP.DiscretePointsCoefficient(svDataSource.SystemType, discretePoints, SplineCoefficient)
                End If
                '//If there are only 2 nodes , this is part of the edge
                If discretePoints.nVertex <= 2 Then SplineCoefficient.abn = 0
                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    v = PWP.CalculateValue_basedOn_DiscretePoints_and_SplineCoefficient(discretePoints, SplineCoefficient, samplePointX, samplePointY, samplePointZ)
                Else
                    v = PWP.CalculateValue_basedOn_DiscretePoints_and_SplineCoefficient(discretePoints, SplineCoefficient, samplePointX, samplePointY)
                End If

                Select Case theICPWP.ICVariable
                    Case SYMENIAInitialConditions.IC_VARIABLE.HEAD
                        ' The elevation subtracted for HEAD is Z in 3D and Y in 2D.
                        If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                            Return (v - samplePointZ) * svDataSource.GlobalModelSettings.ModelSettings(svDataSource.GlobalModelSettings.UnitType)
                        Else
                            Return (v - samplePointY) * svDataSource.GlobalModelSettings.ModelSettings(svDataSource.GlobalModelSettings.UnitType)
                        End If

                    Case SYMENIAInitialConditions.IC_VARIABLE.PRESSUREHEAD
                        Return v * svDataSource.GlobalModelSettings.ModelSettings(svDataSource.GlobalModelSettings.UnitType)
                    Case SYMENIAInitialConditions.IC_VARIABLE.PWP
                        Return v
                    Case SYMENIAInitialConditions.IC_VARIABLE.SUCTION
                        Return v
                End Select
            Case Else
                Throw New System.Exception("Unsupported PWP IC type for this function")
        End Select

        ' An ICVariable not listed above returns the raw interpolated value.
        Return v
    End Function


    ''' <summary>
    ''' evaluate the thin plate spline fitted to the discrete points and return the interpolated value at point (x,y)
    ''' </summary>
    ''' <param name="theDiscretePoints">discrete points with x, y and parameter values to create 3D TPS surface</param>
    ''' <returns>interpolated value</returns>
    Public Shared Function CalculateValue_basedOn_DiscretePoints_and_SplineCoefficient(ByVal theDiscretePoints As Slope_DEF.DiscretePoints, ByVal SplineCoefficient As Slope_DEF.SPLINE_COEFFICIENT, ByVal x As Double, ByVal y As Double) As Double

        Dim val As Double

        ' Without fitted coefficients the value is 0, not an error.
        If SplineCoefficient.abn < 1 Then
            Return 0
        Else
            Dim r As Double
            Dim xK As Double
            Dim yK As Double
            Dim index As Integer = SplineCoefficient.abn - 1 + 3

            ' curve fitting
            Dim i As Integer
            ' The point list and the 2500 cap must match those used when the coefficients were
            ' fitted. Otherwise the weights in b pair with the wrong points.
            For i = 0 To Math.Min(theDiscretePoints.nVertex, 2500) - 1
                xK = theDiscretePoints.pVertex(i).X
                yK = theDiscretePoints.pVertex(i).Y

                ' distance to this control point
                r = Math.Sqrt((xK - x) ^ 2 + (yK - y) ^ 2)

                If r <> 0 Then
                    val = val + SplineCoefficient.b(i) * r * r * Math.Log(r)
                Else
                    val = val + 0.0
                End If

            Next i

            ' With abn control points, b(abn) is the constant term, b(abn+1) the x term and
            ' b(abn+2) the y term. For example, with abn = 5 they are b(5), b(6) and b(7).
            val = val + (SplineCoefficient.b(index - 2) + SplineCoefficient.b(index - 1) * x + SplineCoefficient.b(index) * y)

        End If
        Return val
    End Function

    Public Shared Function CalculateValue_basedOn_DiscretePoints_and_SplineCoefficient(ByVal theDiscretePoints As Slope_DEF.DiscretePoints, ByVal SplineCoefficient As Slope_DEF.SPLINE_COEFFICIENT, ByVal x As Double, ByVal y As Double, ByVal z As Double) As Double

        Dim val As Double

        If SplineCoefficient.abn < 1 Then
            Return 0
        Else
            Dim r As Double
            Dim xK As Double
            Dim yK As Double
            Dim zK As Double
            Dim index As Integer = SplineCoefficient.abn - 1 + 4

            ' curve fitting
            Dim i As Integer
            For i = 0 To Math.Min(theDiscretePoints.nVertex, 2500) - 1
                xK = theDiscretePoints.pVertex(i).X
                yK = theDiscretePoints.pVertex(i).Y
                zK = theDiscretePoints.pVertex(i).Z

                ' distance to this control point
                r = Math.Sqrt((xK - x) ^ 2 + (yK - y) ^ 2 + (zK - z) ^ 2)
                If r <> 0 Then
                    val = val + SplineCoefficient.b(i) * r * r * Math.Log(r)
                Else
                    val = val + 0.0
                End If
            Next i

            ' In 3D, b(abn) to b(abn+3) are the constant, x, y and z terms. For example, with abn
            ' = 5 they are b(5) to b(8).
            val = val + (SplineCoefficient.b(index - 3) + SplineCoefficient.b(index - 2) * x + SplineCoefficient.b(index - 1) * y + SplineCoefficient.b(index) * z)

        End If
        Return val
    End Function


End Class
End Namespace
