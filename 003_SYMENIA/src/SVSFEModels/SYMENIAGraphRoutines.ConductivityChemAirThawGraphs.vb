' Builds x/y point series for soil property charts: thermal conductivity against temperature,
' chemical diffusion and adsorption curves, air conductivity and relative permeability curves, and
' thaw strain against bulk density. The chemical and air entry points read the characters of
' sCurveType and sCurveIndex from right to left. For each character they call a matching
' *_Digi_Total routine, which fills fresh lists and style outputs, and hand each result to
' GraphicsServer_Series. They then call Graph_Finish_Specific with axis titles and formats chosen
' by the curve index. The thermal routine returns its points through ByRef lists instead, and the
' thaw strain routine writes straight into a chart template and data object. Bad input is reported
' with a MessageBox and a False or zero-point result.
Imports System.Math
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels
Partial Public Class SYMENIAGraphRoutines

#Region "    Thermal Graphs"
    ''' <summary>
    ''' Returns conductivity points through the ByRef lists. The temperature range for a computed
    ''' curve comes from the node temperature variable of the FEA state shown for the current macro
    ''' layer. Laboratory data is returned as stored. A constant conductivity returns False. Any
    ''' other method draws the curve through the soil's SVHeat settings, and only the first X and Y
    ''' series of that result are kept.
    ''' </summary>
    Public Shared Function Heat_Conductivity_curve(ByVal currentSoil As OneSoil,
                                                   ByVal objSYMENIAModel As Model.LanroRenModel,
                                                   ByRef x_values As List(Of Double),
                                                   ByRef y_values As List(Of Double),
                                                   ByRef nPoints As Integer,
                                                   ByRef sLegend As String,
                                                   ByRef nMarker As Integer,
                                                   ByRef nLine As Integer,
                                                   ByRef nColor As Integer) As Boolean

        'CHART PARAMETERS
        Dim key_index As Integer
        ' Only the Case Else branch replaces this object; the other branches return before it is
        ' read.
        Dim xTemp As New SYMENIAGraphSource
        Dim strcond As New ArrayList

        Dim crv_xmax, Crv_xmin As Double

        ' Returns before any ByRef output is written, so on failure the caller's lists, counts and
        ' style values stay as they were.
        If objSYMENIAModel.svBEModelDataSource Is Nothing OrElse objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource Is Nothing Then Return False
        If currentSoil Is Nothing Then Return False

        'obtain the column for the Temp (nodes)
        If Not objSYMENIAModel.svBEModelDataSource Is Nothing Then
            If Not objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource Is Nothing Then
                ' Lower-cases the variable names before searching for "te", so the match ignores
                ' case; IndexOf yields -1 when no variable has that name.
                key_index = Variables.VarListToLower(objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)).IndexOf("te")
            End If
        End If
        'this state is the one that the current state of the layer is going to show. The deformations will follow this one
        Dim aState As AcuMeshFEAState = objSYMENIAModel.svFEModelDataSource.FEAStates(objSYMENIAModel.svBEModelDataSource.CurrentState(objSYMENIAModel.svBEModelDataSource.CurrentMacroLayerName) - 1)

        ' The extreme node temperatures of that state become the temperature range of the curve
        ' drawn in the Case Else branch; the laboratory branch ignores them.
        Crv_xmax = aState.VariableMax(key_index)
        Crv_xmin = aState.VariableMin(key_index)

        ' Style outputs and the legend are set before the Select, so every branch leaves them
        ' filled, including the one that returns False.
        nLine = 1
        nColor = 11
        nMarker = 14
        sLegend = "Thermal Conductivity Data"


        Select Case currentSoil.SoilSettings_SVHeat.ThermalCondProperties.CondMethod

            Case Materials.SVHeat.COND_METHOD.LaboratoryData
                ' Laboratory points are copied into the lists only when they are flagged as
                ' varying with temperature; otherwise the lists keep what the caller passed, and
                ' nPoints reports their count.
                If currentSoil.SoilSettings_SVHeat.ThermalCondProperties.DataBasedConductivity.IsChangedWithTemperature Then
                    currentSoil.SoilSettings_SVHeat.ThermalCondProperties.DataBasedConductivity.ToDataList(x_values, y_values)
                End If
                nPoints = y_values.Count
                Return True

            Case Materials.SVHeat.COND_METHOD.ConstantExpression
                ' A constant conductivity has no curve to draw, so the caller gets False with only
                ' the style outputs filled.
                Return False

            Case Else
                ' The same soil water content is passed as both content arguments and Temperature
                ' is the influence factor, so the curve varies only with temperature across
                ' Crv_xmin to Crv_xmax.
                xTemp = currentSoil.SoilSettings_SVHeat.DrawGraphThermalConductivityData(objSYMENIAModel.svFEModelDataSource, Crv_xmin, Crv_xmax,
                                                                                         currentSoil.SoilSettings_SVHeat.Vwc, currentSoil.SoilSettings_SVHeat.Vwc,
                                                                                         Materials.SVHeat.GRAPH_INFLUCE_FACTORS.Temperature,
                                                                                         nPoints, 1, currentSoil)
        End Select

        ' Only the first series of each axis is converted. nPoints is then reset from the
        ' converted X list, replacing any count set during drawing.
        strcond = xTemp.GetSeriesX
        x_values = Miscelllaneous.ConvertArraylistToListD(strcond.Item(0))

        strcond = xTemp.GetSeriesY
        y_values = Miscelllaneous.ConvertArraylistToListD(strcond.Item(0))
        nPoints = x_values.Count

        Return True
    End Function

#End Region

#Region "    Chemical Graphs"
    ''' <summary>
    ''' Builds a chemical property chart into a new graph object. Each digit of sCurveType is a
    ''' stage (0 is drying, anything else wetting), and each character of sCurveIndex picks a curve
    ''' type. One series is added for every stage and curve pair. Axis titles and formats are chosen
    ''' from the first character of sCurveIndex. Returns False, with a warning, when the last series
    ''' added reported no data or when finishing the graph fails.
    ''' </summary>
    Public Shared Function Chem_Graph(svDataSource As SYMENIAFrontEndModelSource,
                                      currentSoil As OneSoil,
                                      ByRef objGraph As SYMENIAGraphSource,
                                      ByVal sCurveIndex As String,
                                      ByVal sCurveType As String) As Boolean
        'CHART PARAMETERS
        Dim sCurveAbounds As String = ""
        Dim x As Integer
        Dim StageState As Integer
        Dim inode As Integer
        Dim n_spot As Integer
        Dim sMarker As String = ""
        Dim nMarker As Integer
        Dim nLines As Integer
        Dim nColor As Integer
        ' Unit labels for the D*, adsorption and concentration axes are resolved from the model's
        ' unit system and time unit.
        Dim sCurveTypeUnits As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "HydDisp")
        Dim sCurveTypeUnitsAdsorption As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "Adsorption")
        Dim sCurveTypeUnitsConc As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "Concentration")
        Dim sCurveTypeUnitsStress As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "Stress")

        Dim New_Data As Integer = 0
        Dim nActive_Curves As Integer = 0
        Dim sGraph_Title As String = ""
        Dim sMat_title As String = ""


        Dim x_values As List(Of Double)
        Dim y_values As List(Of Double)
        Dim z_values As List(Of Double)

        objGraph = New SYMENIAGraphSource
        ' Only a curve index of exactly "1" (D* against water content) gets this axis type
        ' setting; any other string, including combinations, gets the other one.
        If sCurveIndex = "1" Then

            objGraph.SetAxisType(False, True, False)

        Else
            objGraph.SetAxisType(False, False, False)
        End If

        'start a loop for the possible Types of Graph (multiple choices)
        For inode = 1 To Len(sCurveType)
            ' Reads the stage characters right to left. Each one must be a digit, because CInt
            ' fails on other characters. For example, "10" gives StageState 0 and then 1,
            ' producing a drying and then a wetting legend.
            StageState = CInt(Mid(sCurveType, Len(sCurveType) - inode + 1, 1))

            For x = 1 To Len(sCurveIndex)
                ' Reads the curve characters right to left too, so after the loop sMarker holds
                ' the first character. For example, "12" handles "2" and then "1" and ends with
                ' "1", which selects the D* axis layout below.
                sMarker = Mid(sCurveIndex, Len(sCurveIndex) - x + 1, 1)

                ' New lists for each curve keep series from sharing points. Case "3" of
                ' Chem_Digi_Total writes into the passed lists in place, so they must exist before
                ' the call.
                x_values = New List(Of Double)
                y_values = New List(Of Double)
                z_values = New List(Of Double)
                n_spot = Chem_Digi_Total(currentSoil, sMarker, StageState, x_values, y_values, sCurveAbounds, nMarker, nLines, nColor)
                ' Every curve is added, even one with zero points. New_Data keeps only the result
                ' of the latest call, so the check below depends on the last series added.
                New_Data = GraphicsServer_Series(objGraph, n_spot, x_values, y_values, z_values, False, sCurveAbounds, nMarker, nLines, nColor, "", 0, 0, 0, 0)


            Next x

        Next inode
        Dim bReturn As Boolean
        ' The graph is finished only when the last series reported data; otherwise a translated
        ' warning is shown and the result is False.
        If New_Data > 0 Then
            If sMarker = "1" Then
                ' Layout for D* against volumetric water content; the D* title is passed in both
                ' the second and third title slots.
                bReturn = Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "", "Volumetric Water Content", "D* (" & sCurveTypeUnits & ")", "D* (" & sCurveTypeUnits & ")",
                                                    False, False, False, True, 10, 1, 1,
                                                    10, 1, 0, 10, 1, 1, 10, sGraph_Title,
                                                    True, 0.0, 1.0, 1, 1,
                                                    True, 0.0, 1.0, 1, 1,
                                                    True, 0.0, 1.0, 1, 1,
                                                    "0.000", "0e+0", "General", True, True, True, False)
            Else

                ' Any first curve index other than "1" gets concentration and adsorption titles,
                ' so curve types "2" and "3" share this layout.
                bReturn = Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "", "Concentration (" & sCurveTypeUnitsConc & ")", "Adsorption (" & sCurveTypeUnitsAdsorption & ")", "Adsorption (" & sCurveTypeUnitsAdsorption & ")",
                                                    False, True, False, True, 10, 1, 1,
                                                    10, 1, 1, 10, 1, 1, 10, sGraph_Title,
                                                    True, 0.0, 1.0, 1, 1,
                                                    True, 0.0, 1.0, 1, 1,
                                                    True, 0.0, 1.0, 1, 1, "General",
                                                    "0e+0", "General", True, True, True, False)


            End If
        Else
            MessageBox.Show(GlobalSettings.Language.Translate("ValidDataNotPresent"), "Graph", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            bReturn = False
        End If
        If bReturn Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Fills the lists with one experimental curve chosen by nCurveIndex and returns the point
    ''' count. Stored soil arrays are copied before sorting, so the soil data is never reordered.
    ''' The legend ends in " drying" when nData is 0 and " wetting" otherwise. When the needed
    ''' arrays are missing, it returns 0 and leaves the lists as passed.
    ''' </summary>
    Public Shared Function Chem_Digi_Total(ByVal currentSoil As OneSoil,
                                           ByVal nCurveIndex As String,
                                           ByVal nData As Integer,
                                           ByRef x_values As List(Of Double),
                                           ByRef y_values As List(Of Double),
                                           ByRef sLegend As String,
                                           ByRef nMarker As Integer,
                                           ByRef nLine As Integer,
                                           ByRef nColor As Integer) As Integer

        Dim nPoints As Integer = 0

        '*****************************************************************************************

        'nCurveIndex is the marker switch nCurveindex = D* versus water content (nCurveIndex = 1)
        '                                             = Concentration versus adsorption (nCurveIndex = 2)
        '                                             = Adsorption slope versus concentration (nCurveIndex = 3)


        Select Case nCurveIndex
            Case "1"

                ' Both D* arrays must exist; if either is missing, nPoints stays 0, sorting is
                ' skipped and the lists are left as passed.
                If currentSoil.SoilData.DiffVWC IsNot Nothing AndAlso currentSoil.SoilData.DiffDiffusion IsNot Nothing Then
                    x_values = New List(Of Double)(currentSoil.SoilData.DiffVWC)
                    y_values = New List(Of Double)(currentSoil.SoilData.DiffDiffusion)
                    nPoints = y_values.Count
                End If
                If nPoints > 0 Then
                    ' Sorts the paired lists together so each water content stays with its D*
                    ' value; cases "2" and "3" pass the pair in the opposite order.
                    Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, x_values, y_values)
                End If

                sLegend = "Lab Experimental"
                If nData = 0 Then
                    sLegend = sLegend & " drying"
                Else
                    sLegend = sLegend & " wetting"
                End If
                nMarker = 3
                nLine = 5
                nColor = 11

            Case "2"

                ' The copies let the sort below reorder points without touching the soil's stored
                ' sorption arrays.
                If currentSoil.SoilData.SorbConc IsNot Nothing Then
                    x_values = New List(Of Double)(currentSoil.SoilData.SorbConc)
                    y_values = New List(Of Double)(currentSoil.SoilData.SorbAdsorption)
                    nPoints = x_values.Count
                End If
                If nPoints > 0 Then
                    Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                End If
                sLegend = "Experimental"
                If nData = 0 Then
                    sLegend = sLegend & " drying"
                Else
                    sLegend = sLegend & " wetting"
                End If
                nMarker = 4
                nLine = 5
                nColor = 11

            Case "3"

                If currentSoil.SoilData.SorbConc IsNot Nothing Then
                    ' Turns the sorted isotherm into slopes between neighbouring points, and
                    ' Fill_Adsorption_Array overwrites nPoints through its ByRef count. For
                    ' example, concentrations [0, 1, 3] with adsorptions [0, 2, 3] give x [0.5,
                    ' 2], y [2, 0.5] and nPoints 2.
                    Dim conc As New List(Of Double)((currentSoil.SoilData.SorbConc))
                    Dim ads As New List(Of Double)(currentSoil.SoilData.SorbAdsorption)

                    nPoints = conc.Count
                    If nPoints > 0 Then
                        Algorithms.Bubble_Sort_Ascending_ForDoubleList(conc.Count, ads, conc)
                        Fill_Adsorption_Array(conc, ads, nPoints, x_values, y_values)
                    End If

                End If
                sLegend = "Experimental"
                If nData = 0 Then
                    sLegend = sLegend & " drying"
                Else
                    sLegend = sLegend & " wetting"
                End If
                nMarker = 4
                nLine = 5
                nColor = 11

            Case Else
                ' An unknown curve character returns 0 and leaves the lists, legend and style
                ' outputs as passed.
                MessageBox.Show(GlobalSettings.Language.Translate("WrongCurveIndex"), "Graph", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Select
        Return nPoints
    End Function

    ''' <summary>
    ''' Computes finite-difference slopes of y against x between consecutive points and places each
    ''' slope at the midpoint of its interval. The output lists are passed ByVal, but they are
    ''' cleared and filled in place, so the caller sees the new points. StoragePoints returns the
    ''' slope count. With no usable interval, it shows a warning and returns False.
    ''' </summary>
    Public Shared Function Fill_Adsorption_Array(ByVal xTemp As List(Of Double),
                                                 ByVal yTemp As List(Of Double),
                                                 ByRef StoragePoints As Integer,
                                                 ByVal x_values As List(Of Double),
                                                 ByVal y_values As List(Of Double)) As Boolean
        'working array
        Dim Increment, Decrement, tcx, tcy As Double
        Dim i As Integer

        ' Resets the count and outputs so repeated calls never append to earlier results.
        StoragePoints = 0
        x_values.Clear()
        y_values.Clear()
        ' Stops one before the last index, so i + 1 is always valid. A list with fewer than two
        ' points adds nothing, and yTemp must be at least as long as xTemp.
        For i = 0 To xTemp.Count - 2
            tcx = xTemp(i) : tcy = yTemp(i)
            Increment = xTemp(i + 1) : Decrement = yTemp(i + 1)

            ' Pairs with equal x are skipped to avoid dividing by zero, so duplicate
            ' concentrations add no slope.
            If tcx <> Increment Then
                ' For example, points (1, 2) and (3, 3) give the point x = 2, y = (3 - 2) / (3 -
                ' 1) = 0.5.
                x_values.Add((tcx + Increment) / 2.0)
                y_values.Add((Decrement - tcy) / (Increment - tcx))
                StoragePoints += 1
            End If
        Next

        If StoragePoints = 0 Then
            MessageBox.Show(GlobalSettings.Language.Translate("AdsorptionCurveForTheMaterialMustHaveAtLeastTwoPoints"), GlobalSettings.Language.Translate("Fill_Adsorption_Array"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else
            Return True
        End If
    End Function
#End Region

#Region "AIR FLOW"

    ''' <summary>
    ''' Builds an air flow chart. The x quantity and its units depend on the software ID, the curve
    ''' index and the soil's kaDataFOV. sCurveType only sets how many times each curve is drawn,
    ''' because the stage is fixed at 1. Empty curves are skipped, and the final layout is chosen by
    ''' the whole sCurveIndex string. temperature and airPressure are passed through to the curve
    ''' builder.
    ''' </summary>
    Public Shared Function AIR_Graph(svDataSource As SYMENIAFrontEndModelSource,
                                     currentSoil As OneSoil,
                                     ByRef objGraph As SYMENIAGraphSource,
                                     ByVal sCurveIndex As String,
                                     ByVal sCurveType As String,
                                     Optional temperature As Double = 20,
                                     Optional airPressure As Double = 101.3) As Boolean



        Dim sCurveAbounds As String = ""
        Dim x As Integer
        Dim StageState As Integer
        Dim inode As Integer
        Dim n_spot As Integer
        Dim sMarker As String
        Dim nMarker As Integer
        Dim nLines As Integer
        Dim nColor As Integer
        Dim sCurveIndexUnits As String = ""
        Dim xAxisTitle As String = ""
        Dim sCurveUnits As String
        Dim read_label As String = ""
        Dim New_Data As Integer = 0

        Dim sGraph_Title As String = ""

        Dim x_values As List(Of Double)
        Dim y_values As List(Of Double)
        Dim z_values As List(Of Double)
        Dim sHCUnits As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType,
                                                           svDataSource.GlobalModelSettings.UnitS.time, "HC")


        ' Under SVAIRFLOW, indices "3" and "4" plot against water content. Otherwise kaDataFOV
        ' picks air saturation or air pressure. Any other kaDataFOV leaves the label and title
        ' empty.
        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then

            'kaDataFOV is a variable that identifies C1 ( ua, ug, Sa, or Sw )
            If sCurveIndex = "3" OrElse sCurveIndex = "4" Then
                read_label = "VWC"
                xAxisTitle = "Volumetric Water Content"
            ElseIf currentSoil.SoilSettings_AIRFLOW.kaDataFOV = SVSFEModels.Materials.SVAirFlow.DATA_FOV.SA Then
                read_label = "Sa"
                xAxisTitle = "Air Saturation"
            ElseIf currentSoil.SoilSettings_AIRFLOW.kaDataFOV = SVSFEModels.Materials.SVAirFlow.DATA_FOV.UA Then
                read_label = "ua"
                xAxisTitle = "Air Pressure"
            End If

            ' The unit key comes from the air table by label and is empty when no entry matches.
            sCurveIndexUnits = Get_KaFOVUnits(read_label)
        Else
            ' Other software uses the "airsink" unit key for the x axis.
            sCurveIndexUnits = "airsink"
        End If

        sCurveUnits = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType,
                                                        svDataSource.GlobalModelSettings.UnitS.time, sCurveIndexUnits)


        ' Parentheses are added only around a non-empty unit, so titles never end in an empty
        ' "()".
        If Not sCurveUnits = "" Then sCurveUnits = " (" & sCurveUnits & ")"

        New_Data = 0
        objGraph = New SYMENIAGraphSource
        Dim sTimeUnits As String = ""
        Dim sKaUnits As String = ""
        ' Index "2" is a time chart and needs time and sink units for its titles.
        If sCurveIndex = "2" Then
            objGraph.SetAxisType(False, False, False)

            sTimeUnits = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType,
                                                svDataSource.GlobalModelSettings.UnitS.time, "Time")
            sKaUnits = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType,
                                                svDataSource.GlobalModelSettings.UnitS.time, "airsink")

        ElseIf sCurveIndex = "3" Then
            objGraph.SetAxisType(False, False, False)
        Else
            objGraph.SetAxisType(True, True, False)
        End If

        'start a loop for the possible Types of Graph (multiple choices)
        For inode = 1 To Len(sCurveType)
            ' The character read here is discarded. StageState stays 1, so each sCurveType
            ' character just repeats the inner loop.
            Call Mid(sCurveType, Len(sCurveType) - inode + 1, 1)
            StageState = 1

            ' start a loop for each line to be drawn
            For x = 1 To Len(sCurveIndex)
                sMarker = Mid(sCurveIndex, Len(sCurveIndex) - x + 1, 1)
                x_values = New List(Of Double)
                y_values = New List(Of Double)
                z_values = New List(Of Double)
                ' temperature and airPressure are used only by curve type "4".
                n_spot = AIR_Digi_Total(svDataSource, currentSoil, sMarker, StageState, x_values, y_values, sCurveAbounds, nMarker, nLines, nColor, temperature, airPressure)

                ' Curves with no points are not added, so New_Data reflects the last curve that
                ' had data. sCurveAbounds is shared across loop passes and is not reset between
                ' curves.
                If n_spot > 0 Then
                    New_Data = GraphicsServer_Series(objGraph, n_spot, x_values, y_values, z_values, False, sCurveAbounds, nMarker, nLines, nColor, "", 0, 0, 0, 0)
                End If
            Next x

        Next inode


        ' The layout is chosen by the whole sCurveIndex string, so a combination such as "13"
        ' falls through to the kaDataFOV branches.
        If New_Data > 0 Then

            If sCurveIndex = "2" Then

                ' Time chart for sink against time, with the TIME axis option.
                Return Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.TIME, 16, "", "Time (" & sTimeUnits & ")", "Sink (" & sKaUnits & ")", "",
                                                    True, True, False, True, 10, 1, 1,
                                                    10, 1, 1, 10, 1, 1, 10, sGraph_Title,
                                                    True, 0.0, 1.0, 1, 1,
                                                    True, 0.0, 1.0, 1, 1,
                                                    True, 0.0, 1.0, 1, 1,
                                                     "0e+0", "General", "General", True, True, True, False)

            ElseIf sCurveIndex = "3" Then

                ' Relative permeability against the x quantity chosen above, with a "Number"
                ' format string.
                Return Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "",
                                                    xAxisTitle & sCurveUnits, "Relative Permeability",
                                                    xAxisTitle & sCurveUnits,
                                                    False, False, False, False, 10, 1, 1,
                                                    10, 1, 1, 10, 1, 1, 10, sGraph_Title,
                                                    True, 0.0, 1.0, 1, 1,
                                                    True, 0.0, 1.0, 1, 1,
                                                    True, 0.0, 1.0, 1, 1,
                                                    "Number", "General", "General", True, True, True, False)

            ElseIf sCurveIndex = "4" Then

                ' Air conductivity against water content for curve type "4".
                Return Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "",
                                                    xAxisTitle & sCurveUnits, "Air Conductivity (" & sHCUnits & ")",
                                                    xAxisTitle & sCurveUnits,
                                                    False, False, True, True, 10, 1, 1,
                                                    10, 1, 0, 10, 1, 1, 10, sGraph_Title,
                                                    True, 0.0, 1.0, 1, 1,
                                                    True, 0.0, 1.0, 1, 1,
                                                    True, 0.0, 1.0, 1, 1,
                                                    "Number", "General", "General", True, True, True, False)

            ElseIf currentSoil.SoilSettings_AIRFLOW.kaDataFOV = SVSFEModels.Materials.SVAirFlow.DATA_FOV.SA Then

                ' Air conductivity against air saturation, used when the index is none of "2", "3"
                ' or "4" and kaDataFOV is SA.
                Return Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "",
                                                    xAxisTitle & sCurveUnits, "Air Conductivity (" & sHCUnits & ")",
                                                    xAxisTitle & sCurveUnits,
                                                    True, False, True, True, 10, 1, 1,
                                                    10, 1, 0, 10, 1, 1, 10, sGraph_Title,
                                                    True, 0.0, 1.0, 1, 1,
                                                    True, 0.0, 1.0, 1, 1,
                                                    True, 0.0, 1.0, 1, 1,
                                                     "General", "0e+0", "General", True, True, True, False)
            Else

                ' Every remaining case, including UA and any other kaDataFOV, gets the standard
                ' pressure range axis.
                Return Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.STANDARD_PRESSURE_RANGE, 16, "",
                                                    xAxisTitle & sCurveUnits, "Air Conductivity (" & sHCUnits & ")",
                                                    xAxisTitle & sCurveUnits,
                                                    True, True, True, True, 10, 1, 1,
                                                    10, 1, 0, 10, 1, 1, 10, sGraph_Title,
                                                    True, 0.0, 1.0, 1, 1,
                                                    True, 0.0, 1.0, 1, 1,
                                                    True, 0.0, 1.0, 1, 1,
                                                     "0e+0", "0e+0", "General", True, True, True, False)

            End If

        Else
            ' Shown when no non-empty series was added; returns False without finishing the graph.
            MessageBox.Show(GlobalSettings.Language.Translate("NoDataToGraph"), GlobalSettings.Language.Translate("TR_Graph") & " Air", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False

        End If
    End Function

    ''' <summary>
    ''' Fills the lists for one air flow curve and returns its point count. "1" returns the user
    ''' data sorted. "3" and "4" come from the soil's air flow settings at its saturated water
    ''' content. "o" returns the user data sorted and then linearized. Cases "3" and "4" append to
    ''' the passed lists, so those lists must not be Nothing, and these cases do not set sLegend,
    ''' which keeps its incoming value.
    ''' </summary>
    Public Shared Function AIR_Digi_Total(svDataSource As SYMENIAFrontEndModelSource,
                                          ByVal currentSoil As OneSoil,
                                          ByVal nCurveIndex As String,
                                          ByVal nData As Integer,
                                          ByRef x_values As List(Of Double),
                                          ByRef y_values As List(Of Double),
                                          ByRef sLegend As String,
                                          ByRef nMarker As Integer,
                                          ByRef nLine As Integer,
                                          ByRef nColor As Integer,
                                          Optional temperature As Double = 20,
                                          Optional airPressure As Double = 101.3) As Integer

        Dim nPoints As Integer = 0
        Dim currentTS As SYMENIA.SYMENIAUtilities.TimeSerialData


        Select Case nCurveIndex

            Case "1" ' Get the user variable values from the grid

                ' Both user arrays must exist; they are copied so sorting does not reorder the
                ' soil's stored data.
                If currentSoil.SoilData.AirUserVar IsNot Nothing AndAlso currentSoil.SoilData.AirUserKa IsNot Nothing Then
                    x_values = New List(Of Double)(currentSoil.SoilData.AirUserVar)
                    y_values = New List(Of Double)(currentSoil.SoilData.AirUserKa)
                    nPoints = x_values.Count
                End If


                If nPoints > 0 Then
                    Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                End If
                sLegend = "Data"
                nMarker = 4
                nLine = 5
                nColor = 2

            Case "3" ' Relative Permeability

                Dim relativeKsr As IList(Of SYMENIA.SYMENIAUtilities.TimeSerialData)

                ' Each serial entry maps KeyValue to x and VarValue to y.
                relativeKsr = currentSoil.SoilSettings_AIRFLOW.GetRelativePermWithVWCSerialData(currentSoil.SoilSettings_General.satVWC)

                For Each currentTS In relativeKsr
                    x_values.Add(currentTS.KeyValue)
                    y_values.Add(currentTS.VarValue)
                Next
                nPoints = x_values.Count

                nMarker = -1
                nLine = 2
                nColor = 2

            Case "4" 'Ka with unsaturated conditions

                Dim AirCond As IList(Of SYMENIA.SYMENIAUtilities.TimeSerialData)
                ' Air permeability depends on the passed temperature and air pressure as well as
                ' the soil's name and saturated water content.
                AirCond = currentSoil.SoilSettings_AIRFLOW.GetAirPermWithVWCSerialData(svDataSource, temperature, airPressure, currentSoil.SoilName, currentSoil.SoilSettings_General.satVWC)

                For Each currentTS In AirCond
                    x_values.Add(currentTS.KeyValue)
                    y_values.Add(currentTS.VarValue)
                Next
                nPoints = x_values.Count

                nMarker = -1
                nLine = 2
                nColor = 2

            ' Same source and sort as case "1", but the points are then linearized for display as
            ' "Interpolated Data".
            Case "o"
                If currentSoil.SoilData.AirUserVar IsNot Nothing AndAlso currentSoil.SoilData.AirUserKa IsNot Nothing Then
                    x_values = New List(Of Double)(currentSoil.SoilData.AirUserVar)
                    y_values = New List(Of Double)(currentSoil.SoilData.AirUserKa)
                    nPoints = x_values.Count
                End If
                If nPoints > 0 Then
                    'bubble sort
                    Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                    ' linearize data
                    nPoints = GeneralCode.Seep_Linear(currentSoil.SoilUnit, nPoints, x_values, y_values)
                End If
                sLegend = "Interpolated Data"
                nMarker = 14
                nLine = 0
                nColor = 11

            Case Else
                ' An unknown curve character returns 0 and leaves every output as passed.
                MessageBox.Show(GlobalSettings.Language.Translate("WrongCurveIndex"), GlobalSettings.Language.Translate("AirFlow Graph"), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Select

        Return nPoints

    End Function

    ''' <summary>
    ''' Searches the air unit table in order, ignoring case, and returns the units of the first
    ''' entry whose varName matches. Returns "" when nothing matches, and that empty key is then
    ''' passed on to GetUnits.
    ''' </summary>
    Public Shared Function Get_KaFOVUnits(ByVal vName As String) As String

        Dim itemFound As Boolean = False
        Dim i As Integer
        Dim tempList As SVAirFlow.ConstantTables.AIR_KaFOV

        For i = 0 To SVAirFlow.ConstantTables.Air_KaFOVList.Count - 1

            tempList = SVAirFlow.ConstantTables.Air_KaFOVList(i)
            If tempList.varName.ToLower = vName.ToLower Then
                Return tempList.units
            End If
        Next

        Return ""

    End Function

#End Region

#Region "Solid Mechanics Volume"

    ''' <summary>
    ''' Samples the chosen thaw strain function over a fixed bulk density range and clamps each
    ''' strain to 0 through 1. Both lists are cleared and refilled in place; yData is passed ByVal,
    ''' but the caller still sees the new points.
    ''' </summary>
    Private Shared Sub Det_ThawStrainData(ByRef xData As List(Of Double), ByVal yData As List(Of Double), ByRef currentSoil As OneSoil,
                                          ByVal thawstrainMethod As Materials.SVSolid.THAWSTRAIN_CONSTITUTIVE)

        xData.Clear()
        yData.Clear()
        Dim xMin As Double
        Dim xMax As Double
        ' Metric units use 1000 to 2000. The other branch uses the same densities expressed in
        ' pounds per cubic foot.
        If currentSoil.SoilUnit = GeneralDEF.UNIT_TYPE.METRIC Then
            xMin = 1000.0
            xMax = 2000.0
        Else
            xMin = 62.428
            xMax = 124.856
        End If
        Dim xRange As Double = xMax - xMin
        Dim xValue As Double
        Dim yValue As Double
        ' The loop includes both ends, so it yields Digitized_Points + 1 evenly spaced points. For
        ' example, with 4 points the metric x values would be 1000, 1250, 1500, 1750 and 2000.
        For i As Integer = 0 To GRAPH_PROPERTIES.Digitized_Points
            xValue = xMin + i * xRange / GRAPH_PROPERTIES.Digitized_Points
            Select Case thawstrainMethod
                Case Materials.SVSolid.THAWSTRAIN_CONSTITUTIVE.LOGARITHMIC_FUNCTION
                    Dim ath As Double = currentSoil.SoilSettings_SVSolid.ThawCompressProp.thawstrainConstitutive.AThawStrain_Log
                    Dim bth As Double = currentSoil.SoilSettings_SVSolid.ThawCompressProp.thawstrainConstitutive.BThawStrain_Log
                    ' Math.Log is the natural logarithm. For example, a = -2 and b = 0.3 at x =
                    ' 1000 give -2 + 0.3 × 6.9078 ≈ 0.072.
                    yValue = ath + bth * Math.Log(xValue)

                Case Materials.SVSolid.THAWSTRAIN_CONSTITUTIVE.POWER_FUNCTION
                    Dim ath As Double = currentSoil.SoilSettings_SVSolid.ThawCompressProp.thawstrainConstitutive.AThawStrain_Power
                    Dim bth As Double = currentSoil.SoilSettings_SVSolid.ThawCompressProp.thawstrainConstitutive.BThawStrain_Power
                    ' ^ raises xValue to the power bth; xValue is always positive here.
                    yValue = ath * xValue ^ bth

            End Select
            ' Clamps the strain to 0 through 1; for example, 1.3 becomes 1.0 and -0.05 becomes
            ' 0.0.
            If yValue > 1.0 Then yValue = 1.0
            If yValue < 0.0 Then yValue = 0.0
            xData.Add(xValue) : yData.Add(yValue)
        Next
    End Sub

    ''' <summary>
    ''' Resets the chart data and template, then applies the axis labels, units and log flags. It
    ''' adds the laboratory bulk density and thaw strain points when the soil has them. Unless
    ''' chartDataOnly is True (the default), it also adds the computed constitutive curve. Both
    ''' series follow the same sequence: template definition, then label, then data.
    ''' </summary>
    Public Shared Sub GraphThawStrainConstitutive(ByRef theChartTemplate As View.SYMENIAGraphTemplate, ByRef theChartData As SYMENIAGraphDataD, ByRef currentSoil As OneSoil,
                                                  Optional ByVal MaterialName As String = "",
                                                  Optional ByVal LabelX As String = Nothing, Optional ByVal UnitsX As String = Nothing,
                                                  Optional ByVal LabelY As String = Nothing, Optional ByVal UnitsY As String = Nothing,
                                                  Optional ByVal xLogScale As Boolean = False, Optional ByVal yLogScale As Boolean = False,
                                                  Optional ByVal chartDataOnly As Boolean = True)

        theChartData.clear()
        theChartTemplate.ClearSeries()
        theChartTemplate.SetLabelAndUnitsX(LabelX, UnitsX)
        theChartTemplate.SetLabelAndUnitsY(LabelY, UnitsY)
        theChartTemplate.logX = xLogScale
        theChartTemplate.logY = yLogScale

        Dim xData As List(Of Double)
        Dim yData As List(Of Double)


        If currentSoil.SoilData.bulkDensity IsNot Nothing Then
            ' Only bulkDensity is checked; the stored laboratory lists are handed to the chart
            ' data as they are.
            xData = currentSoil.SoilData.bulkDensity
            yData = currentSoil.SoilData.thawStrain
            'ADD THE DATA
            theChartTemplate.AddSeriesDefinition(View.SYMENIAGraphTemplate.LINECOLOR.Green_Laboratory_Data, View.SYMENIAGraphTemplate.MARKERTYPE.Circle, _
                                                 View.SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.POINTS, _
                                                 View.SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
            theChartTemplate.AddSeriesLabel((MaterialName & " (Laboratory Data)"), View.SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
            theChartData.AddASeries(xData, yData)
        End If

        ' With the default chartDataOnly = True, only laboratory points are drawn.
        If chartDataOnly = False Then
            xData = New List(Of Double)
            yData = New List(Of Double)
            ' New lists keep the computed curve separate from the laboratory lists passed to the
            ' chart earlier.
            Det_ThawStrainData(xData, yData, currentSoil, currentSoil.SoilSettings_SVSolid.ThawCompressProp.thawstrainConstitutive.ThawStrainMethod)
            'ADD THE DATA
            theChartTemplate.AddSeriesDefinition(View.SYMENIAGraphTemplate.LINECOLOR.Green_Laboratory_Data, View.SYMENIAGraphTemplate.MARKERTYPE.None, _
                                                 View.SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, _
                                                 View.SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
            ' Only the logarithmic method gets its own label; any other method is labelled as a
            ' power function.
            If currentSoil.SoilSettings_SVSolid.ThawCompressProp.thawstrainConstitutive.ThawStrainMethod = Materials.SVSolid.THAWSTRAIN_CONSTITUTIVE.LOGARITHMIC_FUNCTION Then
                theChartTemplate.AddSeriesLabel((MaterialName & " (Logarithmic Function)"), View.SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
            Else
                theChartTemplate.AddSeriesLabel((MaterialName & " (Power Function)"), View.SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
            End If
            theChartData.AddASeries(xData, yData)
        End If

    End Sub

#End Region

End Class
End Namespace
