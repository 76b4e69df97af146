' Builds graphs of void ratio against stress for one soil, and computes point sets for smoothed
' body-load profiles. Graph_Compression walks a string of one-letter curve codes. For each code it
' asks Digi_Compression_Total for points and styling, and adds a series for every curve that
' returned points before applying the labels, scales and pressure axis. Digi_Compression_Total
' either copies laboratory lists out of the soil data or generates fitted curves through
' Get_Two_Line_Points, Get_Gilson_Points or the soil's compression object. Graph_VoidRatio repeats
' the series-per-curve pattern for each soil model theory. Get_BodyLoad_Points samples a load
' profile whose ramps come from the two cubic helpers.
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSolid.SMMath
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels
    Partial Public Class SYMENIAGraphRoutines

        ''' <summary>
        ''' Fills x_values and y_values for the curve named by the one-letter code and sets the
        ''' legend, marker, line and color numbers that the caller passes to GraphicsServer_Series.
        ''' It returns the point count, which stays 0 when a fit's inputs are invalid or the code is
        ''' unknown. On those paths the ByRef legend and style arguments keep whatever the caller
        ''' passed in. nModification is not read here.
        ''' </summary>
        Shared Function Digi_Compression_Total(ByVal currentSoil As OneSoil, ByVal nCurveIndex As String _
                                                , ByVal nModification As Integer _
                                                , ByRef x_values As List(Of Double), ByRef y_values As List(Of Double) _
                                                , ByRef sLegend As String, ByRef nMarker As Integer _
                                                , ByRef nLine As Integer _
                                                , ByRef nColor As Integer _
                                               ) As Integer
            ' nPtr starts at the Integer default of 0, so every Exit Select path returns 0 and
            ' Graph_Compression leaves that curve off the graph.
            Dim nPtr As Integer
            Select Case nCurveIndex
                Case "D"
                    ' Missing rebound lists are created empty on the soil itself, so the copies
                    ' below never start from Nothing and later readers of SoilData find empty
                    ' lists rather than Nothing.
                    If currentSoil.SoilData.RebtNet_Normal_Stress Is Nothing Then currentSoil.SoilData.RebtNet_Normal_Stress = New Generic.List(Of Double)
                    If currentSoil.SoilData.RebtVoid_Ratio Is Nothing Then currentSoil.SoilData.RebtVoid_Ratio = New Generic.List(Of Double)

                    ' New List(Of Double)(source) copies the soil data, so the sorting below
                    ' reorders only the lists handed back to the caller, never SoilData; the
                    ' caller's own list objects are replaced.
                    x_values = New List(Of Double)(currentSoil.SoilData.RebtNet_Normal_Stress)
                    y_values = New List(Of Double)(currentSoil.SoilData.RebtVoid_Ratio)
                    nPtr = x_values.Count
                    ' Both lists go to the bubble sort together with the point count; the guard
                    ' skips the sort for an empty data set.
                    If nPtr > 0 Then Call Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                    Call Algorithms.Bubble_Sort_Ascending_ForDoubleList(nPtr, x_values, y_values)
                    sLegend = "Oedometer Rebound Data"
                    nMarker = 5
                    nLine = 1
                    nColor = 12

                ' G and S both read the Comt lists and differ only in legend, marker and color,
                ' just as D and H share the Rebt lists.
                Case "G"
                    If currentSoil.SoilData.ComtNet_Normal_Stress Is Nothing Then currentSoil.SoilData.ComtNet_Normal_Stress = New Generic.List(Of Double)
                    If currentSoil.SoilData.ComtVoid_Ratio Is Nothing Then currentSoil.SoilData.ComtVoid_Ratio = New Generic.List(Of Double)

                    x_values = New List(Of Double)(currentSoil.SoilData.ComtNet_Normal_Stress)
                    y_values = New List(Of Double)(currentSoil.SoilData.ComtVoid_Ratio)
                    nPtr = x_values.Count
                    If nPtr > 0 Then Call Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                    sLegend = "Triaxial Compression Data"
                    nMarker = 4
                    nLine = 1
                    nColor = 12

                Case "H"
                    If currentSoil.SoilData.RebtNet_Normal_Stress Is Nothing Then currentSoil.SoilData.RebtNet_Normal_Stress = New Generic.List(Of Double)
                    If currentSoil.SoilData.RebtVoid_Ratio Is Nothing Then currentSoil.SoilData.RebtVoid_Ratio = New Generic.List(Of Double)

                    x_values = New List(Of Double)(currentSoil.SoilData.RebtNet_Normal_Stress)
                    y_values = New List(Of Double)(currentSoil.SoilData.RebtVoid_Ratio)
                    nPtr = x_values.Count
                    If nPtr > 0 Then Call Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                    sLegend = "Triaxial Rebound Data"
                    nMarker = 13
                    nLine = 1
                    nColor = 0

                Case "S"
                    If currentSoil.SoilData.ComtNet_Normal_Stress Is Nothing Then currentSoil.SoilData.ComtNet_Normal_Stress = New Generic.List(Of Double)
                    If currentSoil.SoilData.ComtVoid_Ratio Is Nothing Then currentSoil.SoilData.ComtVoid_Ratio = New Generic.List(Of Double)

                    x_values = New List(Of Double)(currentSoil.SoilData.ComtNet_Normal_Stress)
                    y_values = New List(Of Double)(currentSoil.SoilData.ComtVoid_Ratio)
                    nPtr = x_values.Count
                    If nPtr > 0 Then Call Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                    sLegend = "Oedometer Compression Data"
                    nMarker = 13
                    nLine = 1
                    nColor = 0

                Case "T"
                    ' T and U generate curves instead of copying data: the helper clears and fills
                    ' the lists it is given, and its return value becomes the point count.
                    nPtr = Get_Two_Line_Points(currentSoil, x_values, y_values)
                    sLegend = "Straight-Line Fit"
                    nMarker = 14
                    nLine = 1
                    nColor = 7
                Case "U"

                    nPtr = Get_Gilson_Points(currentSoil, x_values, y_values)
                    sLegend = "Gitirana Fit"
                    nMarker = 14
                    nLine = 1
                    nColor = 15


                Case "F"
                    ' Any invalid Peltatra parameter leaves nPtr at 0, and the curve is skipped
                    ' without a message.
                    If currentSoil.Compression Is Nothing OrElse currentSoil.SoilSettings_SD_FD Is Nothing OrElse _
                    currentSoil.SoilSettings_SD_FD.IsAcoValid = False OrElse currentSoil.SoilSettings_SD_FD.IsNcoValid = False OrElse _
                    currentSoil.SoilSettings_SD_FD.IsMcoValid = False OrElse currentSoil.SoilSettings_SD_FD.IsHrcoValid = False OrElse _
                    currentSoil.Compression.IsVoidRatio1kPaValid = False Then Exit Select
                    ' Digi_Compression receives the void ratio at 1 kPa, the four Peltatra
                    ' parameters and the soil unit; its return value is used as the point count.
                    nPtr = currentSoil.Compression.Digi_Compression(currentSoil.Compression.Void_Ratio_1kPa, currentSoil.SoilSettings_SD_FD.Aco, currentSoil.SoilSettings_SD_FD.Nco, currentSoil.SoilSettings_SD_FD.Mco, currentSoil.SoilSettings_SD_FD.Hrco, x_values, y_values, currentSoil.SoilUnit)
                    sLegend = "Peltatra Fit"
                    nMarker = 14
                    nLine = 1
                    nColor = 14
                Case "P"

                    ' P needs a valid preconsolidation pressure, swelling index, swelling
                    ' pressure, maximum stress and void ratio at 1 kPa, plus a compression index
                    ' that is not NaN; any failure leaves nPtr at 0 and the curve is dropped
                    ' silently.
                    If currentSoil.Compression Is Nothing OrElse currentSoil.SoilSettings_SD_NE Is Nothing OrElse _
                    currentSoil.SoilSettings_SD_NE.IsPreconsolidationPressureValid = False OrElse Double.IsNaN(currentSoil.SoilSettings_SD_NE.CompressionIndex) OrElse _
                    currentSoil.SoilSettings_SD_NE.IsSwellingIndexValid = False OrElse currentSoil.SoilSettings_SD_NE.IsSwellingPressureValid = False OrElse _
                    currentSoil.SoilSettings_SD_NE.IsMaximumStressValid = False OrElse currentSoil.Compression.IsVoidRatio1kPaValid = False Then Exit Select
                    nPtr = currentSoil.Compression.Digi_TwoSlope(currentSoil.Compression.Void_Ratio_1kPa, currentSoil.SoilSettings_SD_NE.CompressionIndex, currentSoil.SoilSettings_SD_NE.Swelling_Index, currentSoil.SoilSettings_SD_NE.Preconsolidation_Pressure, currentSoil.SoilSettings_SD_NE.Swelling_Pressure, currentSoil.SoilSettings_SD_NE.Maximum_Stress, x_values, y_values, 0, currentSoil.SoilUnit)
                    sLegend = "Two-Slope Fit"
                    nMarker = 14
                    nLine = 1
                    nColor = 13
                Case "R"
                    ' R checks the rebound set instead: the rebound preconsolidation and swelling
                    ' pressures, and a rebound swelling index tested through
                    ' Validator.IsValidDouble, alongside the shared compression index and maximum
                    ' stress.
                    If currentSoil.Compression Is Nothing OrElse currentSoil.SoilSettings_SD_NE Is Nothing OrElse _
                        currentSoil.SoilSettings_SD_NE.IsReboundPreconsolidationPressureValid = False OrElse Double.IsNaN(currentSoil.SoilSettings_SD_NE.CompressionIndex) OrElse _
                        Validator.IsValidDouble(currentSoil.SoilSettings_SD_NE.ReboundSwellingIndex) = False OrElse currentSoil.SoilSettings_SD_NE.IsReboundSwellingPressureValid = False OrElse _
                        currentSoil.SoilSettings_SD_NE.IsMaximumStressValid = False OrElse currentSoil.Compression.IsVoidRatio1kPaValid = False Then Exit Select
                    ' Unlike P, the starting void ratio here is Rebound_Void_Ratio from the soil
                    ' settings rather than the compression object's 1 kPa value.
                    nPtr = currentSoil.Compression.Digi_TwoSlope(currentSoil.SoilSettings_SD_NE.Rebound_Void_Ratio, currentSoil.SoilSettings_SD_NE.CompressionIndex, currentSoil.SoilSettings_SD_NE.ReboundSwellingIndex, currentSoil.SoilSettings_SD_NE.Rebound_Preconsolidation_Pressure, currentSoil.SoilSettings_SD_NE.Rebound_Swelling_Pressure, currentSoil.SoilSettings_SD_NE.Maximum_Stress, x_values, y_values, 0, currentSoil.SoilUnit)
                    sLegend = "Two-Slope Rebound Fit"
                    nMarker = 14
                    nLine = 1
                    nColor = 13

                Case "E"
                    If currentSoil.SoilData.ComtNet_Normal_Stress Is Nothing Then currentSoil.SoilData.ComtNet_Normal_Stress = New Generic.List(Of Double)
                    If currentSoil.SoilData.ComtVoid_Ratio Is Nothing Then currentSoil.SoilData.ComtVoid_Ratio = New Generic.List(Of Double)

                    Dim sCurveLabel As String = ""
                    ' The helper supplies both lists and the legend text through sCurveLabel, so
                    ' this curve's legend is not fixed in code.
                    Call CompressionHelper.Get_Compression_ExperimentalData(x_values, y_values, currentSoil, sCurveLabel)

                    nPtr = x_values.Count
                    If nPtr > 0 Then Call Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                    sLegend = sCurveLabel
                    nMarker = 13
                    nLine = 1
                    nColor = 0

                ' An unknown code shows a translated error box and returns 0.
                Case Else
                    System.Windows.Forms.MessageBox.Show(GlobalSettings.Language.Translate("WrongCurveType", Nothing, Nothing, Nothing, Nothing, Nothing), "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Select

            Return nPtr

        End Function

        ''' <summary>
        ''' Draws every curve whose code appears in sGraphType onto objGraph for currentSoil. It
        ''' returns Graph_Finish_Specific's status, or False after a message when no curve produced
        ''' points. COMP_INDEX selects the stored label and scale set, and svDataSource supplies the
        ''' unit system for the stress axis title. nModification is passed through, while
        ''' sFormReport, nFRType and sObjGraph are not read.
        ''' </summary>
        Shared Function Graph_Compression(ByVal svDataSource As SYMENIAFrontEndModelSource, _
                                          ByVal currentSoil As OneSoil, _
                                          ByRef objGraph As SYMENIAGraphSource, _
                                          ByVal sGraphType As String, _
                                          ByVal nModification As Integer, _
                                          ByVal sFormReport As String, _
                                          ByVal nFRType As Integer, _
                                          ByVal sObjGraph As String, _
                                          ByVal COMP_INDEX As Integer) As Boolean
            Dim bStatus As Boolean
            Dim nSeries As Integer
            Dim nGraphLen As Integer
            Dim nPtr As Integer
            Dim nColor As Integer
            Dim nLine As Integer
            Dim nMarker As Integer

            Dim sLegend As String = ""
            Dim x_values As List(Of Double) = Nothing
            Dim y_values As List(Of Double) = Nothing
            Dim z_values As List(Of Double) = Nothing
            nSeries = 0
            Call objGraph.SetAxisType(True, False, False)
            nGraphLen = Len(sGraphType)
            Dim sGraphIndex As String

            For ky As Integer = 1 To nGraphLen
                ' Mid reads the codes from the last character to the first: for "DGT" the order is
                ' T, G, then D, so series are added in reverse string order.
                sGraphIndex = Mid(sGraphType, Len(sGraphType) - ky + 1, 1)
                ' Each code gets new lists so that one curve's points never carry into the next,
                ' since the T and U helpers fill whatever lists they receive.
                x_values = New Generic.List(Of Double)
                y_values = New Generic.List(Of Double)
                z_values = New Generic.List(Of Double)
                nPtr = Digi_Compression_Total(currentSoil, sGraphIndex, nModification, _
                                                      x_values, y_values, sLegend, _
                                                  nMarker, nLine, nColor)

                ' Only curves with at least one point reach the graph; nSeries holds the value
                ' returned by the latest GraphicsServer_Series call.
                If nPtr > 0 Then
                    nSeries = GraphicsServer_Series(objGraph, nPtr, x_values, y_values, z_values, False, sLegend, nMarker, nLine, nColor, "", 0, 0, 0, 0, 1, 0, GeneralDEF.UNIT_TYPE.METRIC)

                End If
            Next ky

            ' nSeries is still 0 when no code returned points, so the user is told there is
            ' nothing to graph and no labels are applied.
            If Not nSeries > 0 Then
                System.Windows.Forms.MessageBox.Show(GlobalSettings.Language.Translate("NoDataToGraph", Nothing, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("SVSolidGraph", Nothing, Nothing, Nothing, Nothing, Nothing), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Return False
            End If

            Dim Heading As String = ""
            Dim sub_title As String = ""
            Dim x_title As String = ""
            Dim y_title As String = ""
            Dim Legend As String = ""
            Dim Legend_Entry As String = ""
            Dim legend_index As String = ""
            Dim i_Font As Integer
            Dim x_points As Integer
            Dim x_minor_points As Integer
            Dim y_points As Integer
            Dim A2 As Integer
            Dim A3 As Integer
            Dim nFormat As Integer
            Dim Frame As Boolean
            Dim nBorder As Integer
            Dim Label_Weight As Boolean
            Dim Use_Minor_Grid As Boolean
            Dim x_min_valid As Boolean
            Dim x_min As Single
            Dim x_step As Single
            Dim x_scale_points As Integer
            Dim x_scale_minor_points As Integer
            Dim y_max_valid As Boolean
            Dim y_max As Single
            Dim y_min As Single
            Dim y_step As Integer
            Dim y_minor_points As Integer
            Dim mode_color As Boolean
            Dim sXFormat As String = ""
            Dim sYFormat As String = ""
            Dim sStressUnits As String
            ' Heading, axis titles, tick counts, frame and legend options all come back through
            ' ByRef arguments from the stored settings for COMP_INDEX.
            Call Get_GraphLabels(COMP_INDEX, Heading, i_Font, x_title, _
                                  Legend, _
                                  x_points, x_minor_points, y_points, _
                                  y_title, _
                                  legend_index, _
                                  A2, A3, nFormat, _
                                  sub_title, _
                                  Frame, nBorder, _
                                  Label_Weight, _
                                  Use_Minor_Grid, _
                                  Legend_Entry)

            ' Axis limits, steps and number formats come back the same way from the scale settings
            ' for COMP_INDEX.
            Call Get_GraphScales(COMP_INDEX, x_min_valid, x_min, x_step, x_scale_points, x_scale_minor_points, y_max_valid, y_max, _
                                y_min, y_step, y_minor_points, mode_color, sXFormat, sYFormat)

            ' The stress unit text follows the model's unit system and is appended to the x title
            ' in parentheses.
            sStressUnits = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "Stress", "")

            ' The soil name is added in brackets only when a heading exists, e.g. "Compression"
            ' becomes "Compression [Clay]", while an empty heading stays empty.
            If Len(Heading) > 0 Then
                Heading = Heading & " [" & currentSoil.SoilName & "]"
            End If

            bStatus = Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.STANDARD_PRESSURE_RANGE, _
                                  16, Heading, x_title & " (" & sStressUnits & ")", y_title, _
                                  sub_title, Frame, Label_Weight, Use_Minor_Grid, False, _
                                  x_points, x_minor_points, y_points, A2, A3, nFormat, _
                                  10, 1, 1, i_Font, Legend_Entry, _
                                  x_min_valid, x_min, x_step, x_scale_points, x_scale_minor_points, _
                                  y_max_valid, y_max, y_min, y_step, y_minor_points, _
                                  True, 0.0, 1.0, 1, 1, _
                                  sXFormat, sYFormat, "General", _
                                  True, True, True, mode_color, nBorder)

            Return bStatus
        End Function
        ''' <summary>
        ''' Returns the number of points kept, or 0 with a message when the void ratio at 1 kPa,
        ''' lambda, kappa or preconsolidation pressure is invalid. Compression and
        ''' SoilSettings_SD_NE are read without Nothing checks, so both must exist.
        ''' </summary>
        Shared Function Get_Two_Line_Points(ByVal currentSoil As OneSoil, ByVal Xary As List(Of Double), ByVal Yary As List(Of Double)) As Integer
            ' this function computes points to draw the 2 transition line of 2 slope equation
            ' this sub will find out points to fit at both slope lines accordingly

            ' this fit both lines into x-y plane
            Dim VRa As Double
            Dim Lamda As Double
            Dim alpha As Double
            Dim pc As Double
            Dim VRb As Double


            If currentSoil.Compression.IsVoidRatio1kPaValid = False OrElse currentSoil.SoilSettings_SD_NE.IsLambdaValid = False OrElse _
            currentSoil.SoilSettings_SD_NE.IsKappaValid = False OrElse currentSoil.SoilSettings_SD_NE.IsPreconsolidationPressureValid = False Then
                System.Windows.Forms.MessageBox.Show(GlobalSettings.Language.Translate("TR_ErrorEntryRequired", Nothing, Nothing, Nothing, Nothing, Nothing), "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Return 0
            End If

            VRa = currentSoil.Compression.Void_Ratio_1kPa
            Lamda = currentSoil.SoilSettings_SD_NE.Lambda
            ' alpha holds Kappa, the slope used up to pc, and Lamda is the slope used beyond pc.
            alpha = currentSoil.SoilSettings_SD_NE.Kappa
            pc = currentSoil.SoilSettings_SD_NE.Preconsolidation_Pressure

            Dim delta_x As Double
            Dim nPts As Integer
            Dim i As Integer
            Dim k As Integer
            Dim x As Double
            Dim y As Double
            Dim incrementFactor As Double

            ' IncrementFactor is read through its text form; a non-empty value is converted back
            ' to Double implicitly, otherwise 0.1 is used.
            If Trim(currentSoil.SoilSettings_SD_NE.IncrementFactor.ToString()) <> "" Then
                incrementFactor = Trim(currentSoil.SoilSettings_SD_NE.IncrementFactor.ToString())
            Else
                incrementFactor = 0.1
            End If

            ' StressPoints follows the same rule, with 50 points as the fallback.
            If Trim(currentSoil.SoilSettings_SD_NE.StressPoints.ToString()) <> "" Then
                nPts = Trim(currentSoil.SoilSettings_SD_NE.StressPoints.ToString())
            Else
                nPts = 50
            End If

            ' VRb is the void ratio reached at pc on the kappa line, so the lambda line starts
            ' there and the curve is continuous at pc: with VRa 1.0, kappa 0.02 and pc 100, VRb =
            ' 1.0 - 0.02 * 4.605 ≈ 0.908.
            VRb = VRa - alpha * Math.Log(pc)
            ' Stress starts at 0.1, and each step multiplies it by 10^incrementFactor; with 0.1
            ' that gives ten points per decade, and 50 points run from 0.1 to about 7943.
            delta_x = 0.1

            ' The lists arrive from the caller, so they are cleared to make sure only this curve's
            ' points are returned.
            Xary.Clear()
            Yary.Clear()

            For i = 0 To nPts - 1
                x = delta_x
                delta_x = Math.Pow(10.0, Math.Log10(delta_x) + incrementFactor) 'the other way of including logscale
                Xary.Add(x)

                If x <= pc Then
                    ' Math.Log is the natural logarithm, so both slopes apply per natural-log unit
                    ' of stress.
                    y = VRa - alpha * Math.Log(x)
                    Yary.Add(y)
                    ' A negative void ratio stops the sweep; i is stepped back one so that the
                    ' trimming below starts there.
                    If Yary(i) < 0.0 Then
                        i = i - 1
                        Exit For
                    End If
                Else
                    ' Beyond pc the curve falls from VRb: at x = 1000 with lambda 0.2 and the
                    ' values above, y = 0.908 - 0.2 * ln 10 ≈ 0.447.
                    y = VRb - Lamda * Math.Log(x / pc)

                    Yary.Add(y)


                    'this is to check that there is not negative values, in case, remove those.
                    If Yary(i) < 0.0 Then
                        i = i - 1
                        Exit For
                    End If
                End If
            Next

            'this is to check that there is not negative values, in case, remove those.
            If Xary.Count > 0 Then
                ' If the point at index 5 is negative, i becomes 4 and entries 5 and 4 are
                ' removed, leaving four points, so the return equals the remaining count. When no
                ' value is negative, the For loop leaves i at nPts and nothing is removed. A
                ' negative first value leaves i at -1, keeps one point and returns -1, which
                ' Graph_Compression treats as no curve.
                If i > -1 Then
                    For k = Xary.Count - 1 To i Step -1
                        Xary.RemoveAt(k)
                        Yary.RemoveAt(k)
                    Next
                End If
            End If

            Return i
        End Function
        ''' <summary>
        ''' Samples the Gitirana void ratio curve over the same stress sweep as Get_Two_Line_Points
        ''' and uses D as an extra parameter. Invalid inputs return 0 without any message.
        ''' </summary>
        Shared Function Get_Gilson_Points(ByVal currentSoil As OneSoil, ByVal Xary As List(Of Double), ByVal Yary As List(Of Double)) As Integer

            ' this is to convert the soil type parameter to gilson to draw the line using the function
            Dim y As Double
            Dim VRa As Double
            Dim Lamda As Double
            Dim Kappa As Double
            Dim pc As Double
            Dim incrementFactor As Double
            Dim nPts As Integer
            Dim x As Double
            Dim D As Double

            If currentSoil.Compression.IsVoidRatio1kPaValid = False OrElse currentSoil.SoilSettings_SD_NE.IsLambdaValid = False OrElse _
            currentSoil.SoilSettings_SD_NE.IsPreconsolidationPressureValid = False OrElse currentSoil.SoilSettings_SD_NE.IsKappaValid = False Then
                Return 0
            End If

            VRa = currentSoil.Compression.Void_Ratio_1kPa
            Lamda = currentSoil.SoilSettings_SD_NE.Lambda
            Kappa = currentSoil.SoilSettings_SD_NE.Kappa
            pc = currentSoil.SoilSettings_SD_NE.Preconsolidation_Pressure
            D = currentSoil.SoilSettings_SD_NE.D

            ' Here IncrementFactor and StressPoints are tested as text but assigned directly, with
            ' the same 0.1 and 50 fallbacks.
            If Trim(currentSoil.SoilSettings_SD_NE.IncrementFactor.ToString()) <> "" Then
                incrementFactor = currentSoil.SoilSettings_SD_NE.IncrementFactor
            Else
                incrementFactor = 0.1
            End If

            If Trim(currentSoil.SoilSettings_SD_NE.StressPoints.ToString()) <> "" Then
                nPts = currentSoil.SoilSettings_SD_NE.StressPoints
            Else
                nPts = 50
            End If

            Dim i As Integer
            Dim k As Integer
            Dim logpc = Math.Log(pc)
            Dim delta_x As Double = 0.1

            Xary.Clear() 'added to reset the container
            Yary.Clear()

            ' delta_x advances after each sample, so the stresses match the two-line curve: 0.1,
            ' 0.1259, 0.1585 and so on for an increment of 0.1.
            For i = 0 To nPts - 1
                x = delta_x
                Xary.Add(x)

                Call Materials.SVSolid.SOIL_SD_NE.Get_Gitirana_VR(VRa, Lamda, Kappa, pc, D, x, y)
                Yary.Add(y)
                If Yary(i) < 0.0 Then
                    i = i - 1
                    Exit For
                End If
                delta_x = Math.Pow(10.0, Math.Log10(delta_x) + incrementFactor)
            Next

            'this is to check that there is not negative values, in case, remove those.
            If Xary.Count > 0 Then
                ' Trimming and the return value follow the same rules as in Get_Two_Line_Points.
                If i > -1 Then
                    For k = Xary.Count - 1 To i Step -1
                        Xary.RemoveAt(k)
                        Yary.RemoveAt(k)
                    Next
                End If
            End If

            Return i
        End Function

        ''' <summary>
        ''' Appends 300 samples of a load that rises from 0 at lstart to load over ltran, holds that
        ''' value up to lend and falls back to 0 over ltran. The ArrayLists are appended to without
        ''' being cleared.
        ''' </summary>
        Public Shared Sub Get_BodyLoad_Points(ByVal load As Double, ByVal lstart As Double, ByVal lend As Double, ByVal ltran As Double, ByVal mend As Double, _
                                              ByRef xValues As ArrayList, ByRef yValues As ArrayList)
            Dim n_numpt As Integer 'the number of points for line
            Dim Delta_x As Double
            Dim i As Integer
            Dim x As Double

            n_numpt = 300
            ' The span ends at lend, or at mend when mend is a number not below lend: lstart 0,
            ' lend 30 and mend 60 give Delta_x = 0.2. x stops at lstart + 299 * Delta_x, one step
            ' short of the span end, so with the lend span the falling ramp is never sampled.
            If Double.IsNaN(mend) OrElse mend < lend Then
                Delta_x = Math.Abs((lend - lstart) / n_numpt)
            Else
                Delta_x = Math.Abs((mend - lstart) / n_numpt)
            End If

            Dim y As Double

            For i = 0 To n_numpt - 1
                x = lstart + Delta_x * i
                xValues.Add(x)
                ' With a positive step, only the first sample, x = lstart, lands here.
                If x <= lstart Then
                    y = 0
                ElseIf x <= lstart + ltran Then
                    y = Cal_bodyloadpoint_smoothing(x, load, lstart, ltran)
                ElseIf x <= lend Then
                    y = load
                ElseIf x <= lend + ltran Then
                    y = Cal_bodyloadpoint_reverse(x, load, lend, ltran)
                Else
                    y = 0
                End If
                yValues.Add(y)
            Next
        End Sub
        ''' <summary>
        ''' Smoothstep ramp: with s = (x - ls) / ltr the value is load * (3s² - 2s³), which is 0
        ''' with zero slope at s = 0 and load with zero slope at s = 1; for load 10 and s = 0.5 it
        ''' gives 5.
        ''' </summary>
        Public Shared Function Cal_bodyloadpoint_smoothing(ByVal x As Double, ByVal load As Double, ByVal ls As Double, ByVal ltr As Double) As Double
            Return -2 * (load / Math.Pow(ltr, 3)) * Math.Pow(x - ls, 3) + _
            3 * (load / Math.Pow(ltr, 2)) * Math.Pow(x - ls, 2)
        End Function
        ''' <summary>
        ''' Mirror of the rising ramp, with s measured back from le + ltr, so it equals load at x =
        ''' le and 0 at x = le + ltr.
        ''' </summary>
        Public Shared Function Cal_bodyloadpoint_reverse(ByVal x As Double, ByVal load As Double, ByVal le As Double, ByVal ltr As Double) As Double
            Return -2 * (load / Math.Pow(ltr, 3)) * Math.Pow(le + ltr - x, 3) + _
            3 * (load / Math.Pow(ltr, 2)) * Math.Pow(le + ltr - x, 2)
        End Function

        ''' <summary>
        ''' Plots one void ratio curve per entry of SoilModelTypeList, each digitised by
        ''' Digi_VoidRatio_Total, then finishes the graph with the model's effective stress variable
        ''' as the x title. The stage, timestep, state, region, layer and solver-list arguments pass
        ''' through unchanged, and RSquared comes back through that call. Returns the finish status,
        ''' or False when no series was added.
        ''' </summary>
        Shared Function Graph_VoidRatio(ByVal currentSoil As OneSoil _
                                        , ByRef objGraph As SYMENIAGraphSource _
                                        , ByVal SoilModelTypeList As List(Of Materials.SVSolid.MODEL_THEORY) _
                                        , ByVal blnShowMsg As Boolean _
                                        , ByVal objSYMENIAModel As LanroRenModel _
                                        , Optional ByVal intStage As Integer = -1 _
                                        , Optional ByRef RSquared As String = "" _
                                        , Optional ByVal currentTimestep As Integer = -1 _
                                        , Optional ByVal currentStateNumber As Integer = -1 _
                                        , Optional ByVal currentRegionIndex As Integer = -1 _
                                        , Optional ByVal currentLayerName As String = "" _
                                        , Optional ByRef SolverXList As List(Of Double) = Nothing _
                                        , Optional ByRef SolverYList As List(Of Double) = Nothing _
                                        ) As Boolean

            Dim nColor As Integer
            Dim nLine As Integer
            Dim nMarker As Integer
            Dim nLineWidth As Integer
            Dim sDims As String = ""
            Dim nSeries As Integer
            Dim nSoilModel As Materials.SVSolid.MODEL_THEORY
            Dim sSoilModelName As String
            Dim nPtr As Integer
            Dim j As Integer
            Dim outer_x As List(Of Double)
            Dim outer_y As List(Of Double)
            Dim outer_z As List(Of Double)
            Dim Units As GeneralDEF.UNIT_TYPE

            ' The number of digitised points per curve comes from the shared GRAPH_PROPERTIES
            ' setting.
            Dim mDigitization_Points As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.Digitized_Points
            Try

                ' The stress unit text for the x title follows the model's unit system.
                Units = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType
                sDims = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, Units, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, "Stress", "")

                nSeries = 0

                sSoilModelName = ""
                For j = 0 To SoilModelTypeList.Count - 1
                    nSoilModel = SoilModelTypeList(j)
                    outer_x = New Generic.List(Of Double)
                    outer_y = New Generic.List(Of Double)
                    outer_z = New Generic.List(Of Double)
                    nPtr = Digi_VoidRatio_Total(currentSoil, nSoilModel, outer_x, outer_y, sSoilModelName, nMarker, nLine, nColor, nLineWidth, _
                                                mDigitization_Points, _
                                                blnShowMsg, _
                                                objSYMENIAModel, _
                                                RSquared, currentTimestep, currentStateNumber, currentRegionIndex, currentLayerName, SolverXList, SolverYList, intStage)

                    ' Unlike Graph_Compression, every model is sent to GraphicsServer_Series
                    ' whatever nPtr is, and only the last return value decides whether the graph
                    ' is finished.
                    nSeries = GraphicsServer_Series(objGraph, nPtr, outer_x, outer_y, outer_z, False, sSoilModelName, nMarker, nLine, nColor, "", 0, 0, 0, nLineWidth, 1, 2, GeneralDEF.UNIT_TYPE.METRIC)

                Next j
                If nSeries > 0 Then
                    Return Graph_Finish_Specific(objGraph _
                                                         , SYMENIAGraphSource.AXISTYPEOPTION.STANDARD_PRESSURE_RANGE _
                                                         , 16, "" _
                                                         , Variables.GetVariableDescription(objSYMENIAModel.svFEModelDataSource, objSYMENIAModel.svFEModelDataSource.GetVerificationEffStressVar()) & " (" & sDims & ")", "Void Ratio" _
                                                         , "" _
                                                         , True, True, False _
                                                         , True, 10, 1 _
                                                         , 1, 10, 1, 1, 10, 1, 1, 10, "" _
                                                         , True, 0.0, 1.0 _
                                                         , 1, 1 _
                                                         , True, 0.0, 1.0, 1 _
                                                         , 1, True, 0.0, 1.0, 1 _
                                                         , 1, "0e+0", "General", "General" _
                                                         , True, True, True, False, 1)
                Else
                    ' blnShowMsg only controls the message; False is returned either way.
                    If blnShowMsg Then
                        System.Windows.Forms.MessageBox.Show(GlobalSettings.Language.Translate("NoDataToGraph", Nothing, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("TR_Graph", Nothing, Nothing, Nothing, Nothing, Nothing) & " Void Ratio", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                    End If
                    Return False
                End If

            Catch ex As System.Exception
                ' After the message the function ends without a Return, so it yields the Boolean
                ' default, False.
                System.Windows.Forms.MessageBox.Show(ex.ToString, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try
        End Function


    End Class

End Namespace
