' Turns soil model formulas into sampled curves and draws soil-water characteristic curves on a
' graph. The two Digi_ functions step suction from GRAPH_PROPERTIES.Suction_Min to Suction_Max
' with linear or log spacing. At each step they evaluate genu_V6P, and for the coupled
' water-content case a solid-model formula as well, and append positive results to the caller's x
' and y lists. The genu_ helpers are closed-form curve equations and their partial derivatives
' with respect to mean stress and suction. Seep_Graph_SWCC digitizes each requested SWCC method
' into fresh lists and adds each as a series to the graph source. It then finishes the axes, with
' titles chosen by whether the negative-suction fit was requested.
Option Strict Off
Option Explicit On

Imports SYMENIA.Utility
Imports SYMENIA.Model
Imports SYMENIA.GeometryModel
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.Materials.Vapor
Imports SYMENIA.SVSFEModels.Materials.Solid
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCC
Imports VB = Microsoft.VisualBasic
Namespace SVSFEModels
Partial Public Class SYMENIAGraphRoutines
#Region "DIGITIZED SOIL PROPERTIES"
    ''' <summary>
    ''' Appends suctions to x_values, and to y_values either the VG-6P value at each suction or,
    ''' when theVar is VWC, that value scaled by the solid-model curve. Returns how many pairs were
    ''' added. It returns 0 when parameters cannot be read or an exception is caught, because the
    ''' function result is not assigned on that path.
    ''' </summary>
    Private Shared Function Digi_V6P_SVFluxSuction(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal dblSmean As Double, ByVal aSoil As OneSoil,
                                                   ByVal theVar As COUPLEDGRAPHVAR, ByVal x_values As ArrayList, ByVal y_values As ArrayList) As Integer
        '----------------------------------------------------------------
        'Digitizes the soil suction properties according to VGM-6-Param
        'returns: the number of arrays
        'aSoil - the objects that holds the properties to digitize
        'dblSmean - the current mean stress state
        '           (see van Genuchten 1980's paper)
        '----------------------------------------------------------------
        Dim intNum_of_Arraycolumns As Integer
        Dim dblCurrentX As Double
        Dim dblCurrentY As Double
        Dim dblTemp_Y_GS As Double
        Dim dblMax_Suction As Double
        Dim dblIncrement As Double
        Dim dblCurrentValue_Graph As Double
        Dim xo As Double
        Dim Beta As Double
        Dim r As Double
        Dim theta_s As Double
        Dim theta_r As Double
        Dim theta_0sat As Double

        Dim dblv As Double
        Dim dblVc As Double

        Dim xoG As Double
        Dim BetaG As Double
        Dim rG As Double
        Dim theta_sG As Double
        Dim theta_rG As Double
        Dim theta_0satG As Double

        Dim dblEG As Double

        Dim blnSuc_Log_Scale As Boolean
        Dim param_Array_Size As Integer

        'Init
        dblCurrentValue_Graph = Double.NaN

        'Get the a bunch of parameters from SVFlux VG-6P
        If Not aSoil.SeepSoilVU.Get_6Parameters(xo, Beta, r, theta_s, theta_r, theta_0sat) Then
            Return 0
        End If

        ' Only the VWC variable needs the second, solid-model parameter set; for any other theVar
        ' these variables stay zero and are not read later.
        Select Case theVar
            Case COUPLEDGRAPHVAR.VWC

                'Get the parameters of the selected soil model
                Select Case aSoil.SoilModelType
                    ' The Gitirana branch needs both VRS parameters and a valid void ratio; if
                    ' either is missing, digitizing ends with 0 points.
                    Case Materials.SVSolid.MODEL_THEORY.NE_GITIRANA
                        If Not aSoil.SoilSettings_SD_NEG.Get_VRSParameters(dblv, dblVc) Then Return 0
                        If Not aSoil.SoilSettings_General.IsVoidRatioValid Then Return 0
                        dblEG = aSoil.SoilSettings_General.VoidRatio

                    Case Materials.SVSolid.MODEL_THEORY.NE_VU
                        If Not aSoil.SoilSettings_SD_NEV.Get_6Parameters(xoG, BetaG, rG, theta_sG, theta_rG, theta_0satG) Then Return 0

                    Case Else
                        ' For VWC, a soil model other than these two returns 0, since the scaling
                        ' step inside the loop would have no formula to evaluate.
                        Return 0
                End Select
        End Select

        'Setup Suction parameters
        dblCurrentY = GRAPH_PROPERTIES.Suction_Min
        dblMax_Suction = GRAPH_PROPERTIES.Suction_Max
        blnSuc_Log_Scale = GRAPH_PROPERTIES.Suction_Log
        param_Array_Size = GRAPH_PROPERTIES.Digitized_Points

        ' For imperial models both suction bounds go through the stress unit conversion before the
        ' step size is computed, so the spacing is built on the converted values.
        If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            dblCurrentY = GeneralDEF.UNITS.ConvertUnits("stress", False, dblCurrentY)
            dblMax_Suction = GeneralDEF.UNITS.ConvertUnits("stress", False, dblMax_Suction)
        End If

        Try
            If blnSuc_Log_Scale = True Then
                ' Log spacing needs Suction_Min above zero, because Math.Log of zero gives
                ' -Infinity and makes the step infinite. Example: min 1, max 1,000,000 and 100
                ' points give a step of ln(1e6)/100 ≈ 0.138, so each suction is about 1.148 times
                ' the last.
                dblIncrement = (System.Math.Log(dblMax_Suction) - System.Math.Log(dblCurrentY)) / param_Array_Size
            Else
                dblIncrement = (dblMax_Suction - dblCurrentY) / param_Array_Size
            End If

            'Digitize soil suction parameters in SVFlux VG-6P format
            dblCurrentX = dblCurrentY
            intNum_of_Arraycolumns = 0
            ' The loop stops after param_Array_Size pairs are stored or once the maximum suction
            ' itself has been evaluated. Points with a non-positive curve value are skipped and
            ' not counted, so fewer than param_Array_Size pairs can come back.
            Do While dblCurrentX <= dblMax_Suction And intNum_of_Arraycolumns < param_Array_Size
                dblCurrentY = genu_V6P(dblCurrentX, dblSmean, xo, Beta, r, theta_s, theta_r, theta_0sat)

                If dblCurrentY > 0 Then
                    x_values.Add(dblCurrentX)
                    If (theVar = COUPLEDGRAPHVAR.VWC) Then
                        Select Case aSoil.SoilModelType
                            Case Materials.SVSolid.MODEL_THEORY.NE_GITIRANA
                                dblTemp_Y_GS = genu_VRS_G(dblCurrentX, dblSmean, dblv, dblVc, dblEG)
                            Case Materials.SVSolid.MODEL_THEORY.NE_VU
                                dblTemp_Y_GS = genu_V6P(dblCurrentX, dblSmean, xoG, BetaG, rG, theta_sG, theta_rG, theta_0satG)
                        End Select
                        ' Scales the hydraulic curve value by g/(1+g), where g is the solid-model
                        ' value at the same suction and mean stress; e.g. a curve value of 0.3 and
                        ' g of 1.0 give 0.3 × 0.5 = 0.15.
                        dblCurrentValue_Graph = dblCurrentY * (dblTemp_Y_GS / (1 + dblTemp_Y_GS))
                        y_values.Add(dblCurrentValue_Graph)
                    Else
                        y_values.Add(dblCurrentY)
                    End If
                    intNum_of_Arraycolumns += 1
                End If

                ' Equality with the maximum can hold because the clamp below sets the suction to
                ' exactly Suction_Max on the last step; this exit keeps the maximum from being
                ' sampled twice.
                If dblCurrentX = dblMax_Suction Then Exit Do

                If blnSuc_Log_Scale = True Then
                    ' Stepping in log space multiplies the suction by Exp(dblIncrement) on each
                    ' pass.
                    dblCurrentX = System.Math.Exp(System.Math.Log(dblCurrentX) + dblIncrement)
                Else
                    dblCurrentX = dblCurrentX + dblIncrement
                End If

                ' Floating-point rounding in the Exp/Log or additive steps can overshoot the
                ' maximum; clamping makes the final sample land exactly on it.
                If dblCurrentX > dblMax_Suction Then dblCurrentX = dblMax_Suction
            Loop

            Digi_V6P_SVFluxSuction = intNum_of_Arraycolumns
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same sampling loop as the suction digitizer, but the parameters come from the NE_VU
    ''' solid settings and the stored y value is genu_V6P itself, with no scaling. Here dblCurrentY
    ''' holds the suction being stepped, not a curve value.
    ''' </summary>
    Private Shared Function Digi_V6P_VoidRatiovsSuction(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal sngCurrentStress As Double, ByVal aSoil As OneSoil,
                                                   ByVal x_values As ArrayList, ByVal y_values As ArrayList) As Integer
        '----------------------------------------------------------------
        'Digitizes the soil suction properties according to VGM-6-Param
        'returns: the number of arrays
        'aSoil - the objects that holds the properties to digitize
        'sngCurrentStress - the current mean stress state
        '           (see van Genuchten 1980's paper)
        '----------------------------------------------------------------
        Dim intNum_of_Arraycolumns As Integer
        Dim dblCurrentX As Double
        Dim dblCurrentY As Double
        Dim dblMax_Suction As Double
        Dim dblIncrement As Double

        Dim xo As Double, Beta As Double, r As Double, theta_s As Double, theta_r As Double, theta_0sat As Double
        Dim blnSuc_Log_Scale As Boolean
        Dim param_Array_Size As Integer
        Dim dblSpecfic_Volume As Double

        'Get a bunch of parameters from SVFlux VG-6P
        If Not aSoil.SoilSettings_SD_NEV.Get_6Parameters(xo, Beta, r, theta_s, theta_r, theta_0sat) Then
            Return 0
        End If

        'Setup Suction parameters
        dblCurrentX = GRAPH_PROPERTIES.Suction_Min
        dblMax_Suction = GRAPH_PROPERTIES.Suction_Max
        blnSuc_Log_Scale = GRAPH_PROPERTIES.Suction_Log
        param_Array_Size = GRAPH_PROPERTIES.Digitized_Points

        If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            dblCurrentX = GeneralDEF.UNITS.ConvertUnits("stress", False, dblCurrentX)
            dblMax_Suction = GeneralDEF.UNITS.ConvertUnits("stress", False, dblMax_Suction)
        End If

        Try
            If blnSuc_Log_Scale Then
                dblIncrement = (System.Math.Log(dblMax_Suction) - System.Math.Log(dblCurrentX)) / param_Array_Size
            Else
                dblIncrement = (dblMax_Suction - dblCurrentX) / param_Array_Size
            End If

            'Digitize soil suction parameters in SVFlux VG-6P format
            dblCurrentY = dblCurrentX
            intNum_of_Arraycolumns = 0
            Do While dblCurrentY <= dblMax_Suction And intNum_of_Arraycolumns < param_Array_Size
                ' sngCurrentStress is held fixed as the mean stress, so the sampled curve varies
                ' with suction only.
                dblSpecfic_Volume = genu_V6P(dblCurrentY, sngCurrentStress, xo, Beta, r, theta_s, theta_r, theta_0sat)

                ' Only positive values are kept and counted, matching the other digitizer.
                If dblSpecfic_Volume > 0 Then
                    x_values.Add(dblCurrentY)
                    y_values.Add(dblSpecfic_Volume)
                    intNum_of_Arraycolumns += 1
                End If

                If dblCurrentY = dblMax_Suction Then Exit Do

                If blnSuc_Log_Scale Then
                    dblCurrentY = System.Math.Exp(System.Math.Log(dblCurrentY) + dblIncrement)
                Else
                    dblCurrentY = dblCurrentY + dblIncrement
                End If

                If dblCurrentY > dblMax_Suction Then dblCurrentY = dblMax_Suction
            Loop

            Digi_V6P_VoidRatiovsSuction = intNum_of_Arraycolumns
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Computes vr0 − Cs·log10(Smean + suction^(Cm/Cs) − 1). Example: Cs 0.1, Cm 0.2, Smean 0 and
    ''' suction 100 give 100² − 1 = 9999, so the result is vr0 − 0.1·3.99996 ≈ vr0 − 0.4.
    ''' </summary>
    Private Shared Function genu_VRS(dblSuction As Double, dblSmean As Double, dblCs As Double, dblCm As Double, dblVr0 As Double) As Double
        Return dblVr0 - dblCs * System.Math.Log10(dblSmean + System.Math.Pow(dblSuction, dblCm / dblCs) - 1.0)
    End Function

    ''' <summary>
    ''' Same as genu_VRS except that the log argument adds 1 instead of subtracting it. With zero
    ''' mean stress, zero suction and positive Cm/Cs the argument is 1, so the result is exactly
    ''' dblVr0. The VWC digitizer uses this form for NE_GITIRANA.
    ''' </summary>
    Private Shared Function genu_VRS_G(dblSuction As Double, dblSmean As Double, dblCs As Double, dblCm As Double, dblVr0 As Double) As Double
        Return dblVr0 - dblCs * System.Math.Log10(dblSmean + System.Math.Pow(dblSuction, dblCm / dblCs) + 1.0)
    End Function

    ''' <summary>
    ''' Partial derivative of genu_VRS_G with respect to mean stress: −Cs/(ln 10 · (1 + Smean +
    ''' suction^(Cm/Cs))). dblVr0 is a constant term and drops out.
    ''' </summary>
    Private Shared Function genu_G_DEDX(dblSuction As Double, dblSmean As Double, dblCs As Double, dblCm As Double, dblVr0 As Double) As Double
        Return -(dblCs / System.Math.Log(10) * (1 / (1 + dblSmean + System.Math.Pow(dblSuction, dblCm / dblCs))))
    End Function

    ''' <summary>
    ''' Partial derivative of genu_VRS_G with respect to suction. The chain rule gives
    ''' Cs·(Cm/Cs)·suction^(Cm/Cs − 1) in the numerator, which reduces to the Cm factor in front.
    ''' </summary>
    Private Shared Function genu_G_DEDY(dblSuction As Double, dblSmean As Double, dblCs As Double, dblCm As Double, dblVr0 As Double) As Double
        Return -(dblCm / System.Math.Log(10) * (System.Math.Pow(dblSuction, dblCm / dblCs - 1) / (1 + dblSmean + System.Math.Pow(dblSuction, dblCm / dblCs))))
    End Function

    ''' <summary>
    ''' Evaluates a + b·log10((1 + c·Smean + d·suction)/(1 + m·Smean + n·suction)). Callers here
    ''' pass xo, Beta, r, theta_s, theta_r, theta_0sat in that order. With zero suction and zero
    ''' mean stress the ratio is 1, so the result is a.
    ''' </summary>
    Private Shared Function genu_V6P(ByVal dblSuction As Double, ByVal dblSmean As Double, ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal d As Double, ByVal m As Double, ByVal n As Double) As Double
        'van Genuchten's 1980 function
        genu_V6P = a + b * System.Math.Log10(((1 + c * dblSmean + d * dblSuction) / (1 + m * dblSmean + n * dblSuction)))
    End Function

    ''' <summary>
    ''' Denominator of the genu_V6P ratio, shared by both derivative helpers so they stay consistent
    ''' with the curve itself.
    ''' </summary>
    Private Shared Function genu_V6P_DEN(ByVal dblSuction As Double, ByVal dblSmean As Double, ByVal m As Double, ByVal n As Double) As Double
        genu_V6P_DEN = 1 + m * dblSmean + n * dblSuction
    End Function

    ''' <summary>
    ''' Partial derivative of genu_V6P with respect to mean stress, from the quotient rule on the
    ''' log argument: b·(c·DEN − m·NUM)/(NUM·DEN·ln 10). The constant a drops out.
    ''' </summary>
    Private Shared Function genu_V6P_DENX(ByVal dblSuction As Double, ByVal dblSmean As Double, ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal d As Double, ByVal m As Double, ByVal n As Double) As Double
        Dim vNUM As Double
        Dim vDEN As Double

        vNUM = 1 + c * dblSmean + d * dblSuction
        vDEN = genu_V6P_DEN(dblSuction, dblSmean, m, n)
        genu_V6P_DENX = b * (c * vDEN - m * vNUM) / (vNUM * vDEN * System.Math.Log(10))
    End Function

    ''' <summary>
    ''' Partial derivative of genu_V6P with respect to suction; it has the same quotient-rule form,
    ''' with d and n in place of c and m.
    ''' </summary>
    Private Shared Function genu_V6P_DENY(ByVal dblSuction As Double, ByVal dblSmean As Double, ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal d As Double, ByVal m As Double, ByVal n As Double) As Double
        Dim vNUM As Double
        Dim vDEN As Double

        vNUM = 1 + c * dblSmean + d * dblSuction
        vDEN = genu_V6P_DEN(dblSuction, dblSmean, m, n)
        genu_V6P_DENY = b * (d * vDEN - n * vNUM) / (vNUM * vDEN * System.Math.Log(10))
    End Function

    ''' <summary>
    ''' Returns k0·vr^b / (1 + a·(suc/gww)^n), but never less than k, so k acts as a floor. Example:
    ''' suc 0 gives k0·vr^b, and with a 1, n 2 and suc equal to gww that value halves.
    ''' </summary>
    Private Shared Function genu_ke(ByVal vr As Double, ByVal suc As Double, ByVal a As Double, ByVal n As Double, ByVal b As Double, ByVal k As Double, ByVal k0 As Double, ByVal gww As Double) As Double
        genu_ke = Math.Max(k, k0 * (vr ^ b) / (1 + a * ((suc / gww) ^ n)))
    End Function

    ''' <summary>
    ''' Returns True only through Graph_Finish_Specific; a failed fit helper, zero series titles or
    ''' a caught exception gives False. The suction and VWC lists and the R-squared text are handed
    ''' on to the digitizing helpers.
    ''' </summary>
    Public Shared Function Seep_Graph_SWCC(ByVal currentSoil As OneSoil, ByRef objGraph As SYMENIAGraphSource, ByVal SWCCMethodList As List(Of SWCC_METHOD), ByVal sCurveType As String, ByVal blnShowMsg As Boolean, ByVal objSYMENIAModel As LanroRenModel, Optional ByVal intStage As Integer = -1, Optional ByRef SWCCRSquared As String = "", Optional ByVal currentTimestep As Integer = -1, Optional ByVal currentStateNumber As Integer = -1, Optional ByVal currentRegionIndex As Integer = -1, Optional ByVal currentLayerName As String = "", Optional ByRef SuctionList As List(Of Double) = Nothing, Optional ByRef VWCList As List(Of Double) = Nothing, Optional blnDataPointsInsteadEquationForMatVer As Boolean = False) As Boolean
        Dim i As Integer
        Dim j As Integer

        Dim intPoints As Integer
        Dim intNumberOfTitles As Integer
        Dim intArrayEnd As Integer
        Dim strMetricNegSuctionUnit As String

        Dim m_X As List(Of Double)
        Dim m_Y As List(Of Double)
        Dim m_Label As List(Of Double)

        Dim k As Integer
        Dim l As Integer
        Dim m As Integer
        Dim idxSWCCMethod As SWCC_METHOD
        Dim strTempLabel As String

        'adding rsquared value to the graph
        Dim sngRSquaredForCurrentSWCC As Double

        'Init
        strMetricNegSuctionUnit = ""

        'Assume
        intPoints = GRAPH_PROPERTIES.Digitized_Points

        Try

            'Get the unit type
            Dim blnUnits As GeneralDEF.UNIT_TYPE
            blnUnits = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType
            ' The stress unit label used in the axis titles depends on the model's unit type and
            ' its time unit.
            strMetricNegSuctionUnit = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID,
                                                                    blnUnits,
                                                                    objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time,
                                                                    "Stress", "")

            intNumberOfTitles = 0
            strTempLabel = ""

            'Graph each SWCC
            For i = 1 To Len(sCurveType)
                'Setup the SWCCs to digitize
                For intMethodIndex As Integer = 0 To SWCCMethodList.Count - 1
                    idxSWCCMethod = SWCCMethodList(intMethodIndex)
                    'Digitize each set of points
                    m_X = New List(Of Double)
                    ' Creating fresh lists for each method keeps one series' points out of the
                    ' next; m_Label is not filled here.
                    m_Y = New List(Of Double)
                    m_Label = New List(Of Double)

                    If idxSWCCMethod = SWCC_METHOD.Fit_NegativeSuction Then

                        ' A False result from either fit helper ends the method at once with
                        ' False. Any series already added stays on objGraph, and the axis setup is
                        ' skipped.
                        If Seep_Digi_SWCC_Fit_NegativeSuction(currentSoil, blnUnits, intArrayEnd, strTempLabel, j, k, l, m, m_X, m_Y, SuctionList, VWCList, sngRSquaredForCurrentSWCC, SWCCRSquared) = False Then
                            Seep_Graph_SWCC = False
                            Exit Function
                        End If

                    ElseIf idxSWCCMethod = SWCC_METHOD.NONEIC_FEHM Then
                        If Seep_Digi_SWCC_NONEIC_FEHM(currentSoil, blnUnits, intArrayEnd, strTempLabel, j, k, l, m, m_X, m_Y, SuctionList, VWCList, sngRSquaredForCurrentSWCC, SWCCRSquared) = False Then
                            Seep_Graph_SWCC = False
                            Exit Function
                        End If

                    Else
                        intArrayEnd = Seep_Digi_SWCC_Total(currentSoil, idxSWCCMethod, m_X, m_Y, strTempLabel, j, k, l, 0, m, intPoints, blnShowMsg, objSYMENIAModel, SWCCRSquared, currentTimestep, currentStateNumber, currentRegionIndex, currentLayerName, SuctionList, VWCList, intStage, blnDataPointsInsteadEquationForMatVer)

                        ' Walks backwards so that RemoveAt does not shift indexes still to be
                        ' visited. Afterwards only positive suctions remain, and the count is
                        ' reset from the trimmed list rather than taken from the digitizer's
                        ' return value.
                        For intPoint As Integer = m_X.Count - 1 To 0 Step -1
                            If m_X(intPoint) <= 0.0# Then
                                m_X.RemoveAt(intPoint)
                                m_Y.RemoveAt(intPoint)
                            End If
                        Next

                        intArrayEnd = m_X.Count

                    End If
                    ' intNumberOfTitles is overwritten on each call, so the check below sees only
                    ' the result of the last series added.
                    intNumberOfTitles = GraphicsServer_Series(objGraph, intArrayEnd, m_X, m_Y, m_Label, False, strTempLabel, j, k, l, "", 0, 0, 0, m, 1, 2, GeneralDEF.UNIT_TYPE.METRIC)
                Next
            Next i

            'Finish the graph
            If intNumberOfTitles <= 0 Then
                ' The warning appears only when blnShowMsg is set; False is returned either way.
                If blnShowMsg = True Then MessageBox.Show(GlobalSettings.Language.Translate("NoDataToGraph", Nothing, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("TR_Graph", Nothing, Nothing, Nothing, Nothing, Nothing) & " SWCC", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Else
                ' Requesting the negative-suction fit switches the x-axis titles to pore water
                ' pressure and sets the second Boolean argument to False; every other argument
                ' matches the soil-suction call.
                If SWCCMethodList.Contains(SWCC_METHOD.Fit_NegativeSuction) Then
                    Return Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.STANDARD_PRESSURE_RANGE, 16, "", "Pore Water Pressure (" & strMetricNegSuctionUnit & ")", "Volumetric water content", "Pore Water Pressure (" & strMetricNegSuctionUnit & ")", True, False, False, True, 10, 1, 1, 10, 1, 1, 10, 1, 1, 10, "", True, 0.0F, 1.0F, 1, 1, True, 0.0F, 1.0F, 1, 1, True, 0.0F, 1.0F, 1, 1, "0e+0", "General", "General", True, True, True, False, 1)
                Else
                    Return Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.STANDARD_PRESSURE_RANGE, 16, "", "Soil suction (" & strMetricNegSuctionUnit & ")", "Volumetric water content", "Soil suction (" & strMetricNegSuctionUnit & ")", True, True, False, True, 10, 1, 1, 10, 1, 1, 10, 1, 1, 10, "", True, 0.0F, 1.0F, 1, 1, True, 0.0F, 1.0F, 1, 1, True, 0.0F, 1.0F, 1, 1, "0e+0", "General", "General", True, True, True, False, 1)
                End If
            End If

        Catch ex As Exception
            ' On an exception the error is shown and the function falls through, returning False
            ' as the default Boolean.
            MessageBox.Show(ex.ToString(), "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#End Region
End Class
End Namespace
