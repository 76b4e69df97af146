' Turns stored graph tables and computed soil curves into series and axis settings on a
' SYMENIAGraphSource. For a stored graph, Graph_AllSeries gets the series count from
' Get_NumSeries, reads each series' style and Series_ID with Get_SeriesInfo, gathers its points
' with Get_SeriesArray, and hands them to GraphicsServer_Series. The three Graph_* soil routines
' work the same way. A Digi_* routine fills the point lists and labels, one series is added, and
' Graph_Finish_Specific applies fixed title, axis, grid and scale settings. The shared lists
' aa_Graph_list, aa_Graph_Series_list and aa_Graph_Points_list are only read here.
' GraphicsServer_Series clamps values using the log flags already on the graph object when it is
' called.
Imports System.Collections.Generic
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.Model
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels
Partial Public Class SYMENIAGraphRoutines

    ''' <summary>
    ''' Collects the points of one series from the shared point list in stored order, putting X and
    ''' Y into the caller's lists at matching positions, and returns how many matched. Both lists
    ''' must be non-null. With no matching Series_ID the result is 0 and the lists are left empty.
    ''' </summary>
    Public Shared Function Get_SeriesArray(nSeriesID As Integer, x_values As ArrayList, y_values As ArrayList) As Integer

        Dim nIndex, nSeries As Integer
        Dim a_Graph_Points As aa_Graph_points
        nSeries = 0
        ' Clearing first lets a caller reuse the same lists without old points staying ahead of
        ' the new ones.
        x_values.Clear()
        y_values.Clear()
        For nIndex = 0 To aa_Graph_Points_list.Count - 1
            a_Graph_Points = aa_Graph_Points_list(nIndex)
            If a_Graph_Points.Series_ID = nSeriesID Then
                x_values.Add(a_Graph_Points.X)
                y_values.Add(a_Graph_Points.Y)
                nSeries = nSeries + 1
            End If
        Next nIndex
        Return nSeries
    End Function
    ''' <summary>
    ''' nSeriesIndex is passed ByVal, so counting it down inside the loop leaves the caller's value
    ''' alone. nSeriesActual receives the Series_ID that Get_SeriesArray then uses to pick points.
    ''' Example: entries with Graph_ID 3, 5, 3, 3 and a request for index 2 of graph 3 go 2→1 at the
    ''' first entry, skip the 5, then 1→0 at the third entry, which is returned. An index of 0 or
    ''' less is counted below zero before any test, so it never matches.
    ''' </summary>
    Public Shared Function Get_SeriesInfo(nGraphIndex As Integer, nSeriesIndex As Integer, ByRef sTitle As String,
            ByRef nLineType As Integer, ByRef nSymbolType As Integer, ByRef nColorType As Integer,
            ByRef SLabel As String, ByRef nLabelLocation As Integer, ByRef nSeriesActual As Integer) As Boolean
        Dim a_Graph_Series As aa_Graph_Series
        sTitle = ""
        SLabel = ""
        nLabelLocation = 0
        ' The scan runs forward and returns the nSeriesIndex-th (1-based) series stored for this
        ' graph. If none matches, False is returned with the title and label cleared and the
        ' location set to 0. The other ByRef values keep what the caller had.
        For nIndex As Integer = 0 To aa_Graph_Series_list.Count - 1
            a_Graph_Series = aa_Graph_Series_list(nIndex)
            ' The count-down must happen before the match test on the same entry, so index 1
            ' selects the very first entry of the graph.
            If a_Graph_Series.Graph_ID = nGraphIndex Then nSeriesIndex -= 1
            If a_Graph_Series.Graph_ID = nGraphIndex AndAlso nSeriesIndex = 0 Then
                sTitle = a_Graph_Series.Legend
                nLineType = a_Graph_Series.Line_Type
                nSymbolType = a_Graph_Series.Symbol_Type
                nColorType = a_Graph_Series.Color_Type
                SLabel = a_Graph_Series.Label
                nSeriesActual = a_Graph_Series.Series_ID
                nLabelLocation = a_Graph_Series.Label_Location
                Return True
            End If
        Next nIndex
        Return False
    End Function
    ''' <summary>
    ''' Copies the scale settings of the first graph whose Graph_ID matches. If none matches it
    ''' returns False, and every ByRef argument keeps the value the caller passed in.
    ''' </summary>
    Public Shared Function Get_GraphScales(nGraphIndex As Integer, ByRef xAutomatic As Boolean, ByRef xMinimum As Single, ByRef xMaximum As Single, ByRef xMajorDiv As Integer, ByRef xMinorDiv As Integer, ByRef yAutomatic As Boolean, ByRef yMinimum As Single, ByRef yMaximum As Single, ByRef yMajorDiv As Integer, ByRef yMinorDiv As Integer, ByRef nUniform As Boolean, ByRef sXLabelFormat As String, ByRef sYLabelFormat As String) As Boolean
        Dim a_Graph As aa_Graph
        For nIndex As Integer = 0 To aa_Graph_list.Count - 1
            a_Graph = aa_Graph_list(nIndex)
            If a_Graph.Graph_ID = nGraphIndex Then
                xAutomatic = a_Graph.X_Scale_Automatic
                yAutomatic = a_Graph.Y_Scale_Automatic
                nUniform = a_Graph.Uniform_Axis
                sXLabelFormat = a_Graph.X_Label_Format
                sYLabelFormat = a_Graph.Y_Label_Format
                xMinimum = a_Graph.X_Scale_Minimum
                xMaximum = a_Graph.X_Scale_Maximum
                yMinimum = a_Graph.Y_Scale_Minimum
                yMaximum = a_Graph.Y_Scale_Maximum
                xMajorDiv = a_Graph.X_Major_Divisions
                xMinorDiv = a_Graph.X_Minor_Divisions
                yMajorDiv = a_Graph.Y_Major_Divisions
                yMinorDiv = a_Graph.Y_Minor_Divisions
                Return True
            End If
        Next nIndex
        Return False
    End Function
    ''' <summary>
    ''' Draws every stored series of one graph onto objGraph in index order 1..n, so legend and
    ''' colour order follow the order of the series list. It always returns True. nFill and nFrame
    ''' are never assigned, so they go through as 0.
    ''' </summary>
    Public Shared Function Graph_AllSeries(objGraph As SYMENIAGraphSource, nGraphIndex As Integer) As Boolean
        Dim xValues As ArrayList
        Dim yValues As ArrayList
        Dim zValues As ArrayList
        Dim sTitle As String = ""
        Dim SLabel As String = ""

        Dim lineType As Integer
        Dim LocationCode As Integer
        Dim seriesActual As Integer
        Dim nPoints, nFill, nFrame As Integer
        Dim a, nSeries, nColor, nMarker As Integer

        nSeries = Get_NumSeries(nGraphIndex)

        For a = 1 To nSeries
            Get_SeriesInfo(nGraphIndex, a, sTitle, lineType, nMarker, nColor, SLabel, LocationCode, seriesActual)
            ' Fresh lists for each pass give every series its own list objects rather than sharing
            ' one set across series.
            xValues = New ArrayList
            yValues = New ArrayList
            zValues = New ArrayList
            nPoints = Get_SeriesArray(seriesActual, xValues, yValues)
            ' The empty zValues list is never indexed because n3DPresent is False. The trailing 0,
            ' 1, 2 are gallery type, line width and point size.
            GraphicsServer_Series(objGraph, nPoints, xValues, yValues, zValues, False, sTitle, nMarker, lineType, nColor, SLabel, LocationCode, nFill, nFrame, 0, 1, 2)
        Next
        Return True
    End Function
    ''' <summary>
    ''' Overload for List(Of Double) input. It converts the three lists to ArrayLists and forwards
    ''' every argument to the ArrayList overload. Any log-axis clamping is written into the
    ''' converted ArrayLists, so the caller's Double lists are not changed by it.
    ''' </summary>
    Public Shared Function GraphicsServer_Series(objGraph As SYMENIAGraphSource, nPoints As Integer, x_values As List(Of Double), y_values As List(Of Double), z_values As List(Of Double), n3DPresent As Boolean, Legend As String, iMarker As Integer, iLineType As Integer, iColor As Integer, sSeriesLabel As String, nSeriesLocation As Integer, nSeriesFill As Integer, nSeriesFrame As Integer, iGallery As Integer, Optional iLineWidth As Integer = 1, Optional nPointSize As Integer = 2, Optional unitType As UNIT_TYPE = UNIT_TYPE.METRIC) As Integer
        Dim x_values_arraylist As ArrayList = Miscelllaneous.ConvertListDToArrayList(x_values)
        Dim y_values_arraylist As ArrayList = Miscelllaneous.ConvertListDToArrayList(y_values)
        Dim z_values_arraylist As ArrayList = Miscelllaneous.ConvertListDToArrayList(z_values)
        Return GraphicsServer_Series(objGraph, nPoints, x_values_arraylist, y_values_arraylist, z_values_arraylist, n3DPresent, Legend, iMarker, iLineType, iColor, sSeriesLabel, nSeriesLocation,
               nSeriesFill, nSeriesFrame, iGallery, iLineWidth, nPointSize, unitType)
    End Function

    ''' <summary>
    ''' Adds one series to objGraph and returns the new series count, which is also this series'
    ''' 1-based position. Each list must hold at least nPoints items (z only when n3DPresent). Any
    ''' exception, such as an index past the end or a non-numeric entry, is shown in a message box
    ''' and -1 is returned. Callers that test for a result above 0 therefore treat both "no points"
    ''' and "error" as failure.
    ''' </summary>
    Public Shared Function GraphicsServer_Series(objGraph As SYMENIAGraphSource, nPoints As Integer, x_values As ArrayList, y_values As ArrayList, z_values As ArrayList, n3DPresent As Boolean, Legend As String, iMarker As Integer, iLineType As Integer, iColor As Integer, sSeriesLabel As String, nSeriesLocation As Integer, nSeriesFill As Integer, nSeriesFrame As Integer, iGallery As Integer, Optional iLineWidth As Integer = 1, Optional nPointSize As Integer = 2, Optional unitType As UNIT_TYPE = UNIT_TYPE.METRIC) As Integer
        Dim x = 0
        Try
            ' A non-positive count adds nothing and reports the existing count. A caller that
            ' checks for a result above 0 still sees success if the graph already held series.
            If nPoints <= 0 Then Return objGraph.NumberOfSeries
            ' MaxPoints only ever grows, so it keeps the length of the longest series added to
            ' this graph.
            If nPoints > objGraph.MaxPoints Then objGraph.MaxPoints = nPoints

            For x = 0 To nPoints - 1
                ' A log axis cannot show zero or negative values, so these are replaced with a
                ' small positive floor. Because And evaluates both sides, every X and Y entry goes
                ' through CDbl even on a linear axis.
                If objGraph.LogX And CDbl(x_values(x)) <= 0 Then
                    x_values(x) = GetDefaultGRAPH_MIN(unitType)
                End If
                If objGraph.LogY And CDbl(y_values(x)) <= 0 Then
                    y_values(x) = GetDefaultGRAPH_MIN(unitType)
                End If
                ' Z values are only touched for 3D data, which lets 2D callers pass an empty Z
                ' list.
                If n3DPresent Then
                    If objGraph.LogZ And CDbl(z_values(x)) <= 0 Then
                        z_values(x) = GetDefaultGRAPH_MIN(unitType)
                    End If
                End If
            Next
            objGraph.AddASeries(x_values, y_values, z_values)
            objGraph.NumberOfSeries = objGraph.NumberOfSeries + 1
            ' If the requested colour equals the last colour added, it is shifted by 2 within
            ' 0..19 so neighbouring series differ. Example: last 5, request 5 gives 7; last 19,
            ' request 19 gives 21 Mod 20 = 1. Only the previous series is compared, so a colour
            ' may repeat from earlier series.
            If objGraph.GetLineColor.Count > 0 Then
                If iColor = CInt(objGraph.GetLineColor(objGraph.GetLineColor.Count - 1)) Then
                    objGraph.AddLineColor((iColor + 2) Mod 20)
                Else
                    objGraph.AddLineColor(iColor)
                End If
            Else
                objGraph.AddLineColor(iColor)
            End If

            ' Each call appends exactly one entry to every per-series list on objGraph, after
            ' AddASeries. This keeps position n of the colour, marker, line, width, legend, size,
            ' gallery and label lists tied to series n. Skipping one of these calls would shift
            ' the styles of every later series.
            objGraph.AddMarkerType(iMarker)
            objGraph.AddLineType(iLineType)
            objGraph.AddLineWidth(iLineWidth)
            objGraph.AddLineLegend(Legend)
            objGraph.AddMarkerPointSize(nPointSize)
            objGraph.AddGalleryType(iGallery)
            Dim sLabel As String = sSeriesLabel
            objGraph.AddSeriesLabel(sLabel)
            Return objGraph.NumberOfSeries
        Catch ex As Exception
            ' The error dialog's caption is the translated text for the method name.
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("GraphicsServer_Series", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns the floor used in place of non-positive values on log axes. Imperial models get one
    ''' constant and every other unit type gets 0.001.
    ''' </summary>
    Public Shared Function GetDefaultGRAPH_MIN(unitType As UNIT_TYPE) As Double
        If unitType = UNIT_TYPE.IMPERIAL Then
            Return 0.020885000228881838
        Else
            Return 0.001
        End If
    End Function
    ''' <summary>
    ''' Copies every display setting onto objGraph and returns True. Graph types 25 and 26 make the
    ''' graph 3D and any other type makes it 2D. A label containing "(" is split into caption and
    ''' units. If a label has "(" with no later ")", Substring gets a negative length and throws. A
    ''' Nothing label also throws. In either case the message box appears and False is returned, and
    ''' the settings already applied stay on the graph.
    ''' </summary>
    Public Shared Function Graph_Finish_Specific(objGraph As SYMENIAGraphSource, XAxisTypeOption As SYMENIAGraphSource.AXISTYPEOPTION,
    nGraphType As Integer, sTitle As String, XLabel As String, YLabel As String, ZLabel As String,
    nLegend As Boolean, xLog As Boolean, yLog As Boolean, zLog As Boolean, XLabelSize As Integer, nXMajGridPenStyle As Integer,
    nXMinGridPenStyle As Integer, YLabelSize As Integer, nYMajGridPenStyle As Integer, nYMinGridPenStyle As Integer,
    ZLabelSize As Integer, nZMajGridPenStyle As Integer, nZMinGridPenStyle As Integer, nTitleSize As Integer,
    sFootnote As String, xAutomatic As Boolean, xMinimum As Single, xMaximum As Single,
    xMajorDiv As Integer, xMinorDiv As Integer, yAutomatic As Boolean, yMinimum As Single,
    yMaximum As Single, yMajorDiv As Integer, yMinorDiv As Integer, zAutomatic As Boolean,
    zMinimum As Single, zMaximum As Single, zMajorDiv As Integer, zMinorDiv As Integer,
    sXLabelFormat As String, sYLabelFormat As String, sZLabelFormat As String, xVisible As Boolean,
    yVisible As Boolean, zVisible As Boolean, nUniform As Boolean,
    Optional nLegendPosition As Integer = 0) As Boolean
        Try
            ' LegendPosition is written here and again further down with the same value, so either
            ' assignment alone gives the same result.
            objGraph.LegendPosition = nLegendPosition
            If (nGraphType = 25) Or (nGraphType = 26) Then
                objGraph.Is2D = False
            Else
                objGraph.Is2D = True
            End If
            objGraph.Title = sTitle
            objGraph.FootNote = sFootnote
            objGraph.ShowAxisX = xVisible
            objGraph.ShowAxisY = yVisible
            objGraph.ShowAxisZ = zVisible
            objGraph.LogX = xLog
            objGraph.LogY = yLog
            objGraph.LogZ = zLog
            objGraph.ShowLegend = nLegend
            objGraph.LegendPosition = nLegendPosition
            objGraph.MajorGridPenStyle_X = nXMajGridPenStyle
            objGraph.MajorGridPenStyle_Y = nYMajGridPenStyle
            objGraph.MajorGridPenStyle_Z = nZMajGridPenStyle

            objGraph.MinorGridPenStyle_X = nXMinGridPenStyle
            objGraph.MinorGridPenStyle_Y = nYMinGridPenStyle
            objGraph.MinorGridPenStyle_Z = nZMinGridPenStyle

            objGraph.MinX = xMinimum
            objGraph.MinY = yMinimum
            objGraph.MinZ = zMinimum
            objGraph.MaxX = xMaximum
            objGraph.MaxY = yMaximum
            objGraph.MaxZ = zMaximum
            objGraph.MajorDivX = xMajorDiv
            objGraph.MajorDivY = yMajorDiv
            objGraph.MajorDivZ = zMajorDiv
            objGraph.MinorDivX = xMinorDiv
            objGraph.MinorDivY = yMinorDiv
            objGraph.MinorDivZ = zMinorDiv
            objGraph.AutomaticX = xAutomatic
            objGraph.AutomaticY = yAutomatic
            objGraph.AutomaticZ = zAutomatic
            objGraph.LabelX = XLabel
            objGraph.LabelY = YLabel
            objGraph.LabelZ = ZLabel
            ' Example: "Soil Suction (kPa)" has "(" at index 13 and ")" at 17. UnitsX becomes the
            ' 3 characters from 14, "kPa", and LabelX becomes "Soil Suction " with its trailing
            ' space kept. Without "(" the full text stays as LabelX and UnitsX is not set.
            If XLabel.Contains("(") Then
                objGraph.UnitsX = XLabel.Substring(XLabel.IndexOf("(") + 1, XLabel.IndexOf(")") - XLabel.IndexOf("(") - 1)
                objGraph.LabelX = XLabel.Substring(0, XLabel.IndexOf("("))
            End If
            If YLabel.Contains("(") Then
                objGraph.UnitsY = YLabel.Substring(YLabel.IndexOf("(") + 1, YLabel.IndexOf(")") - YLabel.IndexOf("(") - 1)
                objGraph.LabelY = YLabel.Substring(0, YLabel.IndexOf("("))
            End If
            If ZLabel.Contains("(") Then
                objGraph.UnitsZ = ZLabel.Substring(ZLabel.IndexOf("(") + 1, ZLabel.IndexOf(")") - ZLabel.IndexOf("(") - 1)
                objGraph.LabelZ = ZLabel.Substring(0, ZLabel.IndexOf("("))
            End If
            objGraph.SizeOfTitle = nTitleSize
            objGraph.SizeOfLabelX = XLabelSize
            objGraph.SizeOfLabelY = YLabelSize
            objGraph.SizeOfLabelZ = ZLabelSize
            objGraph.XAxisTypeOption = XAxisTypeOption
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Graph_Finish_Specific", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Chooses the X-axis caption and axis type for a result plot. Elevation plots get "Distance
    ''' (length units)" and leave XAxisTypeOption as the caller passed it. Transient models use
    ''' time. Otherwise SRFVSMTD plots use a translated trial caption, models whose process list
    ''' holds SVSOLID use "Increment", and the rest use "Stage", all with the STAGE axis type.
    ''' Elevation is tested before the transient flag, so an elevation plot of a transient model
    ''' still gets distance.
    ''' </summary>
    Public Shared Sub Get_XAxis_OptionandTimeUnits(objSYMENIAModel As LanroRenModel, aPlot As PLOT_SETTINGS, ByRef strTimeUnit As String, ByRef XAxisTypeOption As SYMENIAGraphSource.AXISTYPEOPTION)
        If aPlot.TypeIndex = PLOT_INDEX.ELEVATION Then
            ' The unit text comes from UNITS.GetUnits for "length" in the model's unit system. The
            ' parentheses let Graph_Finish_Specific later split it into caption and units.
            strTimeUnit = "Distance (" & UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.NULL, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, "length", "") & ")"
        Else
            If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                strTimeUnit = "Time (" & objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time & ")"
                XAxisTypeOption = SYMENIAGraphSource.AXISTYPEOPTION.TIME
            Else
                If aPlot.TypeIndex = PLOT_INDEX.SRFVSMTD Then
                    strTimeUnit = GlobalSettings.Language.Translate("TR_Trial", Nothing, Nothing, Nothing, Nothing, Nothing)
                    XAxisTypeOption = SYMENIAGraphSource.AXISTYPEOPTION.STAGE
                Else
                    If objSYMENIAModel.svFEModelDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID) Then
                        strTimeUnit = "Increment"
                        XAxisTypeOption = SYMENIAGraphSource.AXISTYPEOPTION.STAGE
                    Else
                        strTimeUnit = "Stage"
                        XAxisTypeOption = SYMENIAGraphSource.AXISTYPEOPTION.STAGE
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the full axis caption for a coupled variable, with units in parentheses for suction,
    ''' net mean stress and hydraulic conductivity. Graph_Finish_Specific later splits those into
    ''' caption and units. Only those three cases read svDataSource, so it may be Nothing for the
    ''' unitless variables but not for them. An unlisted value returns an empty string.
    ''' </summary>
    Public Shared Function CoupledGraphVarLabel(theVar As COUPLEDGRAPHVAR, Optional svDataSource As SYMENIAFrontEndModelSource = Nothing) As String
        Select Case theVar
            Case COUPLEDGRAPHVAR.SATURATION
                Return "Degree of Saturation"
            Case COUPLEDGRAPHVAR.VWC
                Return "Volumetric Water Content"
            Case COUPLEDGRAPHVAR.GWC
                Return "Gravimetric Water Content"
            Case COUPLEDGRAPHVAR.SUCTION
                Return "Soil Suction (" & UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.NULL, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "stress", "") & ")"
            Case COUPLEDGRAPHVAR.NETMEANSTRESS
                Return "Net Mean Stress (" & UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.NULL, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "stress", "") & ")"
            Case COUPLEDGRAPHVAR.VOIDRATIO
                Return "Void Ratio"
            Case COUPLEDGRAPHVAR.HYDRAULICCONDUCTIVITY
                Return "Hydraulic Conductivity (" & UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.NULL, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "hc", "") & ")"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Short form of the same captions, such as for compact legends. The same rule applies:
    ''' svDataSource must be supplied for suction, net mean stress and hydraulic conductivity, and
    ''' an unlisted value gives "".
    ''' </summary>
    Public Shared Function CoupledGraphVarShortLabel(theVar As COUPLEDGRAPHVAR, Optional svDataSource As SYMENIAFrontEndModelSource = Nothing) As String
        Select Case theVar
            Case COUPLEDGRAPHVAR.SATURATION
                Return "Sat"
            Case COUPLEDGRAPHVAR.VWC
                Return "vwc"
            Case COUPLEDGRAPHVAR.GWC
                Return "gwc"
            Case COUPLEDGRAPHVAR.SUCTION
                Return "suc (" & UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.NULL, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "stress", "") & ")"
            Case COUPLEDGRAPHVAR.NETMEANSTRESS
                Return "Nms (" & UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.NULL, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "stress", "") & ")"
            Case COUPLEDGRAPHVAR.VOIDRATIO
                Return "e"
            Case COUPLEDGRAPHVAR.HYDRAULICCONDUCTIVITY
                Return "k (" & UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.NULL, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "hc", "") & ")"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Plots hydraulic conductivity against suction or void ratio for one soil as a single series
    ''' on objGraph. It returns False when no points come back, when adding the series fails, or
    ''' when theXVar is neither VOIDRATIO nor SUCTION. The series is added before
    ''' Graph_Finish_Specific sets LogX and LogY, so clamping uses whatever log flags objGraph
    ''' already had.
    ''' </summary>
    Public Shared Function Graph_Ke(svDataSource As SYMENIAFrontEndModelSource, currentSoil As SYMENIA.SVSFEModels.Materials.OneSoil, objGraph As SYMENIAGraphSource, sngSuction As Double, sngVR As Double, theXVar As COUPLEDGRAPHVAR) As Boolean
        Dim nSeries As Integer = 0
        Dim strLegend As String = ""
        Dim VariableXLabel As String = ""
        Dim VariableYLabel As String = ""
        Dim x_values As New ArrayList
        Dim y_values As New ArrayList
        Dim z_values As New ArrayList
        Dim sLabel As String = ""
        Dim nMarker As Integer
        Dim nLine As Integer
        Dim nColor As Integer
        Dim nPoints As Integer

        nPoints = Digi_Ke_Total(svDataSource, currentSoil, sngSuction, sngVR, theXVar, x_values, y_values, strLegend, nMarker,
                                nLine, nColor, VariableXLabel, VariableYLabel)
        ' With no points the series step is skipped, nSeries stays 0, and the method falls through
        ' to False.
        If nPoints > 0 Then
            nSeries = GraphicsServer_Series(objGraph, nPoints, x_values, y_values, z_values, False, strLegend, nMarker, nLine, nColor, sLabel, 0, 0, 0, 0, 1, 2)
        End If
        If nSeries > 0 Then
            If theXVar = COUPLEDGRAPHVAR.VOIDRATIO Then
                ' Graph type 16 gives a 2D graph. Against void ratio the X axis is linear and the
                ' Y axis (conductivity) is logarithmic. Scales are automatic, so the 0 and 1
                ' limits are only fallbacks. The legend is shown at position 1, and X labels use
                ' the "0e+0" format.
                Return Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "", VariableXLabel, VariableYLabel, "", True, False, True, False, 10, 1, 1, 10, 1, 0, 10, 1, 1, 10, "", True, 0, 1.0F, 1, 1, True, 0, 1.0F, 1, 1, True, 0, 1.0F, 1, 1, "0e+0", "General", "General", True, True, True, False, 1)
            ElseIf theXVar = COUPLEDGRAPHVAR.SUCTION Then
                ' Same settings as the void-ratio case except that X is also logarithmic, giving a
                ' log-log plot of conductivity against suction.
                Return Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "", VariableXLabel, VariableYLabel, "", True, True, True, False, 10, 1, 1, 10, 1, 0, 10, 1, 1, 10, "", True, 0, 1.0F, 1, 1, True, 0, 1.0F, 1, 1, True, 0, 1.0F, 1, 1, "0e+0", "General", "General", True, True, True, False, 1)
            End If
        Else
            Return False
        End If
        Return False
    End Function
    ''' <summary>
    ''' Plots a volumetric water content or void ratio curve against suction or net mean stress for
    ''' one soil as a single series. It returns False when there are no points or adding the series
    ''' fails. Finishing uses a logarithmic X axis and a linear Y axis with automatic scales.
    ''' </summary>
    Public Shared Function Graph_V6P(svDataSource As SYMENIAFrontEndModelSource, currentSoil As SYMENIA.SVSFEModels.Materials.OneSoil, objGraph As SYMENIAGraphSource, sngSuction As Double, sngStress As Double, theXVar As COUPLEDGRAPHVAR, theYVar As COUPLEDGRAPHVAR) As Boolean
        Dim nSeries As Integer = 0
        Dim strLegend As String = ""
        Dim VariableXLabel As String = ""
        Dim VariableYLabel As String = ""
        Dim x_values As New ArrayList
        Dim y_values As New ArrayList
        Dim z_values As New ArrayList
        Dim sLabel As String = ""
        Dim nMarker As Integer
        Dim nLine As Integer
        Dim nColor As Integer
        Dim nPoints As Integer

        nPoints = Digi_V6P_Total(svDataSource, currentSoil, sngSuction, sngStress, theXVar, theYVar, x_values, y_values, strLegend, nMarker,
                                nLine, nColor, VariableXLabel, VariableYLabel)
        If nPoints > 0 Then
            nSeries = GraphicsServer_Series(objGraph, nPoints, x_values, y_values, z_values, False, strLegend, nMarker, nLine, nColor, sLabel, 0, 0, 0, 0, 1, 2)
        End If
        If nSeries > 0 Then
            Return Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "", VariableXLabel, VariableYLabel, "", True, True, False, False, 10, 1, 1, 10, 1, 0, 10, 1, 1, 10, "", True, 0, 1.0F, 1, 1, True, 0, 1.0F, 1, 1, True, 0, 1.0F, 1, 1, "0e+0", "General", "General", True, True, True, False, 1)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same flow as Graph_V6P but with points from Digi_VRS_Total and only one chosen variable. The
    ''' finishing settings are identical: log X, linear Y, automatic scales, legend at position 1.
    ''' </summary>
    Public Shared Function Graph_VRS(svDataSource As SYMENIAFrontEndModelSource, currentSoil As SYMENIA.SVSFEModels.Materials.OneSoil, objGraph As SYMENIAGraphSource, sngSuction As Double, sngStress As Double, theXVar As COUPLEDGRAPHVAR) As Boolean
        Dim nSeries As Integer = 0
        Dim strLegend As String = ""
        Dim VariableXLabel As String = ""
        Dim VariableYLabel As String = ""
        Dim x_values As New ArrayList
        Dim y_values As New ArrayList
        Dim z_values As New ArrayList
        Dim sLabel As String = ""
        Dim nMarker As Integer
        Dim nLine As Integer
        Dim nColor As Integer
        Dim nPoints As Integer

        nPoints = Digi_VRS_Total(svDataSource, currentSoil, sngSuction, sngStress, theXVar, x_values, y_values, strLegend, nMarker,
                                nLine, nColor, VariableXLabel, VariableYLabel)
        If nPoints > 0 Then
            nSeries = GraphicsServer_Series(objGraph, nPoints, x_values, y_values, z_values, False, strLegend, nMarker, nLine, nColor, sLabel, 0, 0, 0, 0, 1, 2)
        End If
        If nSeries > 0 Then
            Return Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "", VariableXLabel, VariableYLabel, "", True, True, False, False, 10, 1, 1, 10, 1, 0, 10, 1, 1, 10, "", True, 0, 1.0F, 1, 1, True, 0, 1.0F, 1, 1, True, 0, 1.0F, 1, 1, "0e+0", "General", "General", True, True, True, False, 1)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Picks the conductivity curve by X variable. Points are computed only when the soil's
    ''' Get_KeParameters returns True. The legend, style and labels are set anyway, so the caller
    ''' gets labels even with zero points. Any other X variable changes nothing and returns 0.
    ''' </summary>
    Private Shared Function Digi_Ke_Total(svDataSource As SYMENIAFrontEndModelSource, currentSoil As SYMENIA.SVSFEModels.Materials.OneSoil, sngSuction As Double, sngVR As Double, theXVar As COUPLEDGRAPHVAR, ByRef x_values As ArrayList, ByRef y_values As ArrayList, ByRef sLegend As String, ByRef nMarker As Integer, ByRef nLine As Integer, ByRef nColor As Integer, ByRef XLabel As String, ByRef YLabel As String) As Integer
        Dim nTypeOfAnalysis As Integer
        Dim a, b, c, d As Double
        Dim nPoints As Integer = 0

        Select Case theXVar
            Case COUPLEDGRAPHVAR.SUCTION
                If currentSoil.SeepPermeabilityVu.Get_KeParameters(nTypeOfAnalysis, a, b, c, d) Then
                    ' The suction curve is computed at the fixed void ratio sngVR, so that value
                    ' is the one named in the legend.
                    nPoints = Digi_Ke_Suction(svDataSource, sngVR, a, b, c, d, nTypeOfAnalysis, svDataSource.GlobalModelSettings.ModelSettings(svDataSource.GlobalModelSettings.UnitType), x_values, y_values)
                End If
                ' Example: sngVR 0.8 gives "Void Ratio = 0.8". ToString uses the current culture,
                ' so the decimal separator can differ.
                sLegend = "Void Ratio = " & sngVR.ToString
                nMarker = 14
                nLine = 1
                nColor = 1
                XLabel = CoupledGraphVarLabel(theXVar, svDataSource)
                YLabel = CoupledGraphVarLabel(COUPLEDGRAPHVAR.HYDRAULICCONDUCTIVITY, svDataSource)
            Case COUPLEDGRAPHVAR.VOIDRATIO
                If currentSoil.SeepPermeabilityVu.Get_KeParameters(nTypeOfAnalysis, a, b, c, d) Then
                    ' The void-ratio curve is computed at the fixed suction sngSuction, and its
                    ' legend names that suction with stress units.
                    nPoints = Digi_Ke_VR(svDataSource, sngSuction, a, b, c, d, nTypeOfAnalysis, svDataSource.GlobalModelSettings.ModelSettings(svDataSource.GlobalModelSettings.UnitType), x_values, y_values)
                End If
                sLegend = "Soil Suction = " & sngSuction.ToString & " " & UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "Stress", "")
                nMarker = 14
                nLine = 1
                nColor = 1
                XLabel = CoupledGraphVarLabel(theXVar, svDataSource)
                YLabel = CoupledGraphVarLabel(COUPLEDGRAPHVAR.HYDRAULICCONDUCTIVITY, svDataSource)
        End Select
        Return nPoints
    End Function
    ''' <summary>
    ''' Routes to a curve routine by the X variable and then the Y variable. VWC or 0 goes to the
    ''' SVFlux routines, which also receive theYVar. VOIDRATIO goes to the void-ratio routines. Any
    ''' other Y variable computes no points but still sets the legend and labels. The legend names
    ''' the value held fixed: stress for suction plots and suction for stress plots.
    ''' </summary>
    Public Shared Function Digi_V6P_Total(svDataSource As SYMENIAFrontEndModelSource, currentSoil As SYMENIA.SVSFEModels.Materials.OneSoil, sngSuction As Double, sngStress As Double, theXVar As COUPLEDGRAPHVAR, theYVar As COUPLEDGRAPHVAR, ByRef x_values As ArrayList, ByRef y_values As ArrayList, ByRef sLegend As String, ByRef nMarker As Integer, ByRef nLine As Integer, ByRef nColor As Integer, ByRef XLabel As String, ByRef YLabel As String) As Integer
        Dim nPoints As Integer = 0

        Select Case theXVar
            Case COUPLEDGRAPHVAR.SUCTION
                If theYVar = COUPLEDGRAPHVAR.VWC OrElse theYVar = 0 Then
                    nPoints = Digi_V6P_SVFluxSuction(svDataSource, sngStress, currentSoil, theYVar, x_values, y_values)
                ElseIf theYVar = COUPLEDGRAPHVAR.VOIDRATIO Then
                    nPoints = Digi_V6P_VoidRatiovsSuction(svDataSource, sngStress, currentSoil, x_values, y_values)
                End If
                sLegend = "Net Mean Stress = " & sngStress.ToString & " " & UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "Stress", "")
                nMarker = 14
                nLine = 1
                nColor = 1
                XLabel = CoupledGraphVarLabel(theXVar, svDataSource)
                ' No data source is passed, so this suits only Y variables whose caption carries
                ' no units. Suction, stress or conductivity here would dereference Nothing.
                YLabel = CoupledGraphVarLabel(theYVar)

            Case COUPLEDGRAPHVAR.NETMEANSTRESS
                If theYVar = COUPLEDGRAPHVAR.VWC OrElse theYVar = 0 Then
                    nPoints = Digi_V6P_SVFluxStress(svDataSource, sngSuction, currentSoil, theYVar, x_values, y_values)
                ElseIf theYVar = COUPLEDGRAPHVAR.VOIDRATIO Then
                    nPoints = Digi_V6P_VoidRatiovsStress(svDataSource, sngSuction, currentSoil, x_values, y_values)
                End If
                sLegend = "Soil Suction = " & sngSuction.ToString & " " & UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "Stress", "")
                nMarker = 14
                nLine = 1
                nColor = 1
                XLabel = CoupledGraphVarLabel(theXVar, svDataSource)
                YLabel = CoupledGraphVarLabel(theYVar)
        End Select
        Return nPoints
    End Function

End Class
End Namespace
