' These routines sample soil constitutive curves into paired x and y lists for graphing. Each one
' steps an independent variable (suction, net mean stress or void ratio) from a minimum to a
' maximum. It evaluates a model function at each step and appends the point. The sampling range,
' log or linear spacing and point count come from GRAPH_PROPERTIES, and the soil parameters come
' from the OneSoil settings objects. A failed parameter or void-ratio check returns 0 before any
' sampling starts. Digi_VRS_Total picks the suction or the stress sweep and also fills in the
' legend, marker, line, colour and axis labels for the chart.
Imports SYMENIA.Utility
Imports SYMENIA.SVSFEModels.Materials
Imports VDF.Core.EntryPoint
Imports VDF.Core
Imports SYMENIA.Conversion
Imports System.Math
Imports System.Data.SQLite

Namespace SVSFEModels
Partial Public Class SYMENIAGraphRoutines

 #Region "Coupled Variables"

    'Digitized Graph Data
    Private Shared Function Digi_VRS_Total(svDataSource As SYMENIAFrontEndModelSource, ByVal currentSoil As OneSoil, ByVal sngSuction As Double, ByVal sngStress As Double, ByVal theXVar As COUPLEDGRAPHVAR, ByRef x_values As ArrayList, ByRef y_values As ArrayList, ByRef sLegend As String, ByRef nMarker As Integer, ByRef nLine As Integer, ByRef nColor As Integer, ByRef XLabel As String, ByRef YLabel As String) As Integer

        ' Starts at 0, so an x variable other than suction or net mean stress returns 0 and leaves
        ' the lists and the output labels untouched.
        Digi_VRS_Total = 0
        Select Case theXVar
            Case COUPLEDGRAPHVAR.SUCTION 'Suction
                Digi_VRS_Total = Digi_VRS_Suction(svDataSource, sngStress, x_values, y_values, currentSoil)
                ' The legend shows the stress that is held fixed during the sweep, followed by the
                ' model's stress unit string.
                sLegend = "Net Mean Stress = " + sngStress.ToString + " " + GeneralDEF.UNITS.GetUnits(SYMENIA.GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "Stress", "")
                nMarker = 14
                nLine = 1
                nColor = 1
                XLabel = CoupledGraphVarLabel(theXVar, svDataSource)
                ' Both cases plot void ratio on the y axis. That label is looked up without a data
                ' source, while the x label gets one.
                YLabel = CoupledGraphVarLabel(COUPLEDGRAPHVAR.VOIDRATIO, Nothing)
            Case COUPLEDGRAPHVAR.NETMEANSTRESS 'Net Mean Stress
                Digi_VRS_Total = Digi_VRS_Stress(svDataSource, sngSuction, x_values, y_values, currentSoil)
                sLegend = "Soil Suction = " + sngSuction.ToString + " " + GeneralDEF.UNITS.GetUnits(SYMENIA.GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "Stress", "")
                nMarker = 14
                nLine = 1
                nColor = 1
                XLabel = CoupledGraphVarLabel(theXVar, svDataSource)
                YLabel = CoupledGraphVarLabel(COUPLEDGRAPHVAR.VOIDRATIO, Nothing)
            ' Any other COUPLEDGRAPHVAR falls through with the return value still 0.
            Case Else
        End Select
    End Function


    'To digitize Sr=Ckai^3/(1+vr) VS Log Suction for the Taylor Geomechanics
    Public Shared Function Digi_Taylor(ByVal C As Double, ByVal vr As Double, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double), ByVal UnitType As GeneralDEF.UNIT_TYPE) As Integer

        ' Returns the number of points written. It returns 0 when the range lookup fails or when C
        ' or vr is not positive.
        Digi_Taylor = 0
        Dim SnStep As Double
        Dim minSn As Double
        Dim maxSn As Double

        Dim bSuctionLog As Boolean
        Dim n_pt As Integer
        ' Only n_pt from this lookup is used later, because the min and max it returns are
        ' overwritten below.
        If SYMENIA.SVSFEModels.Materials.SV5_Graph_Properties.Get_SuctionMinMax(UnitType, minSn, maxSn, bSuctionLog, n_pt) = False Then
            Exit Function
        End If

        ' These checks come before the lists are touched, so an early exit leaves any
        ' caller-supplied lists exactly as they were.
        If C <= 0 Then Exit Function
        If vr <= 0 Then Exit Function

        ' The lists are passed ByRef, so a caller may pass Nothing and receive new lists, while
        ' existing lists are emptied and reused.
        If x_values Is Nothing Then
            x_values = New List(Of Double)
        Else
            x_values.Clear()
        End If

        If y_values Is Nothing Then
            y_values = New List(Of Double)
        Else
            y_values.Clear()
        End If

        Dim Suction As Double
        Dim nCount As Integer
        Dim KeMax As Double

        ' The sweep always runs linearly over suction 0.1 to 7, whatever GRAPH_PROPERTIES holds.
        minSn = 0.1
        maxSn = 7

        ' With n_pt = 69, for example, the step is 6.9 / 69 = 0.1, so points fall at 0.1, 0.2 and
        ' so on up to 7.
        SnStep = (maxSn - minSn) / n_pt
        Suction = minSn
        nCount = 1
        ' Each point uses C·s³/(1+vr). For C = 1, vr = 0.5 and s = 2 this gives 8 / 1.5 ≈ 5.333.
        Do While Suction <= maxSn
            KeMax = C * ((Suction) ^ 3) / (1 + vr)
            x_values.Add(Suction)
            y_values.Add(KeMax)
            'Increment Suction
            nCount = nCount + 1
            ' Together with the clamp below, this makes the last point land exactly on maxSn even
            ' when the summed steps overshoot by rounding, and the loop then ends.
            If Suction = maxSn Then Exit Do
            Suction = Suction + SnStep
            If Suction > maxSn Then Suction = maxSn
        Loop

        ' nCount starts at 1 and rises once per point, so subtracting 1 gives the number of points
        ' added.
        Digi_Taylor = nCount - 1

    End Function

    Private Shared Function Digi_Ke_VR(svDataSource As SYMENIAFrontEndModelSource, ByVal dblSuction As Double, ByVal a As Double, ByVal b As Double, ByVal n As Double, ByVal k As Double, ByVal k0 As Double, ByVal gww As Double,
                                   ByVal x_values As ArrayList, ByVal y_values As ArrayList) As Integer

        ' Sweeps void ratio linearly from 0.01 to 10 at a fixed suction and plots genu_ke. The
        ' lists are not cleared, so points are appended to whatever the caller passed in.
        Dim sn As Double
        Dim strain As Double
        Dim e_min As Double = 0.01
        Dim e_max As Double = 10
        Dim e_step As Double
        Dim bLogScale As Boolean = GRAPH_PROPERTIES.Suction_Log
        Dim iEStep As Integer

        ' ndigi caps the number of accepted points, not the number of evaluations.
        Dim ndigi As Integer = GRAPH_PROPERTIES.Digitized_Points
        Try
            e_step = (e_max - e_min) / ndigi
            sn = e_min
            iEStep = 0
            ' There are ndigi + 1 grid values from e_min to e_max, so the count cap can stop the
            ' loop first. With ndigi = 100 and every value positive, the 100th point is 0.01 + 99
            ' × 0.0999 = 9.9001, and 10 is never reached.
            Do Until sn > e_max Or iEStep >= ndigi
                strain = genu_ke(sn, dblSuction, a, n, b, k, k0, gww)
                ' Non-positive results are skipped and do not count toward ndigi, so the sweep
                ' carries on to the next void ratio.
                If strain > 0 Then
                    x_values.Add(sn)
                    y_values.Add(strain)
                    iEStep = iEStep + 1
                End If
                ' When sn has been clamped to e_max, this exit stops the loop after that point.
                ' Without it, sn would stay at e_max (never greater) and be evaluated again and
                ' again until the count cap was hit.
                If sn = e_max Then
                    Exit Do
                End If
                sn = sn + e_step
                If sn > e_max Then sn = e_max

            Loop
            ' If an exception is raised, this line is skipped and the function returns its default
            ' of 0. Points already appended stay in the lists.
            Digi_Ke_VR = iEStep
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    Private Shared Function Digi_Ke_Suction(svDataSource As SYMENIAFrontEndModelSource, ByVal sngVR As Double, ByVal a As Double, ByVal b As Double, ByVal n As Double, ByVal k As Double, ByVal k0 As Double, ByVal gww As Double,
                                   ByVal x_values As ArrayList, ByVal y_values As ArrayList) As Integer

        Dim sngStrain As Double
        Dim dblCurrentSuction As Double
        Dim sngStep As Double
        Dim sngSmin As Double = GRAPH_PROPERTIES.Suction_Min
        Dim sngSmax As Double = GRAPH_PROPERTIES.Suction_Max
        Dim bLogScale As Boolean = GRAPH_PROPERTIES.Suction_Log
        Dim lCount As Integer
        Dim ndigi As Integer = GRAPH_PROPERTIES.Digitized_Points

        ' For Imperial models, the stored range limits are passed through the stress conversion
        ' before the step is computed.
        If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            sngSmin = GeneralDEF.UNITS.ConvertUnits("stress", False, sngSmin)
            sngSmax = GeneralDEF.UNITS.ConvertUnits("stress", False, sngSmax)
        End If

        Try
            ' On a log scale the step is equal in ln(suction). For example, 1 to 1e6 with ndigi =
            ' 60 gives ln(1e6)/60 ≈ 0.2303, which multiplies suction by about 1.259 per point, or
            ' 10 points per decade. This needs a positive minimum.
            If bLogScale = True Then
                sngStep = (System.Math.Log(sngSmax) - System.Math.Log(sngSmin)) / ndigi
            Else
                sngStep = (sngSmax - sngSmin) / ndigi
            End If

            dblCurrentSuction = sngSmin
            lCount = 0
            ' The sweep stops after ndigi positive points or after the maximum has been evaluated,
            ' whichever comes first.
            Do Until dblCurrentSuction > sngSmax Or lCount >= ndigi
                ' The void ratio stays fixed while suction varies. This is the reverse of
                ' Digi_Ke_VR, which holds suction fixed.
                sngStrain = genu_ke(sngVR, dblCurrentSuction, a, n, b, k, k0, gww)
                If sngStrain > 0 Then
                    x_values.Add(dblCurrentSuction)
                    y_values.Add(sngStrain)
                    lCount = lCount + 1
                End If
                ' The clamp below sets the value to exactly sngSmax, so this equality test ends
                ' the loop after the maximum is sampled.
                If dblCurrentSuction = sngSmax Then Exit Do
                If bLogScale = True Then
                    ' Stepping in log space means exp(ln(s) + step), which multiplies s by a
                    ' constant ratio each time.
                    dblCurrentSuction = Math.Exp(System.Math.Log(dblCurrentSuction) + sngStep)
                Else
                    dblCurrentSuction = dblCurrentSuction + sngStep
                End If
                If dblCurrentSuction > sngSmax Then dblCurrentSuction = sngSmax
            Loop
            Return lCount
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End Try
    End Function

    Private Shared Function Digi_VRS_Stress(svDataSource As SYMENIAFrontEndModelSource, ByVal sngSuction As Double,
                                   ByVal x_values As ArrayList, ByVal y_values As ArrayList, currentSoil As OneSoil) As Integer
        Dim aa As Double
        Dim da_ds As Double
        Dim vro As Double
        Dim sngStress As Double
        Dim sngVR As Double
        Dim sngStep As Double
        Dim sngSmin As Double = GRAPH_PROPERTIES.Suction_Min
        Dim sngSmax As Double = GRAPH_PROPERTIES.Suction_Max
        Dim bLogScale As Boolean = GRAPH_PROPERTIES.Suction_Log
        Dim lCount As Integer
        Dim ndigi As Integer = GRAPH_PROPERTIES.Digitized_Points

        If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            sngSmin = GeneralDEF.UNITS.ConvertUnits("stress", False, sngSmin)
            sngSmax = GeneralDEF.UNITS.ConvertUnits("stress", False, sngSmax)
        End If

        ' Both parameters must load and the soil's void ratio must be valid. Otherwise the lists
        ' are left unchanged and 0 is returned.
        If Not currentSoil.SoilSettings_SD_NEG.Get_VRSParameters(aa, da_ds) Then
            Return 0
        End If

        If Not currentSoil.SoilSettings_General.IsVoidRatioValid() Then
            Return 0
        End If
        ' The soil's general void ratio is passed to genu_VRS_G as vro on every sample.
        vro = currentSoil.SoilSettings_General.VoidRatio

        Try
            If bLogScale = True Then
                sngStep = (System.Math.Log(sngSmax) - System.Math.Log(sngSmin)) / ndigi
            Else
                sngStep = (sngSmax - sngSmin) / ndigi
            End If

            ' The stress axis reuses the suction range limits from GRAPH_PROPERTIES as its own min
            ' and max.
            sngStress = sngSmin
            lCount = 0
            Do Until sngStress > sngSmax Or lCount >= ndigi
                ' Suction is held at sngSuction while stress varies. Only positive void ratios
                ' become points.
                sngVR = genu_VRS_G(sngSuction, sngStress, aa, da_ds, vro)
                If sngVR > 0 Then
                    x_values.Add(sngStress)
                    y_values.Add(sngVR)
                    lCount = lCount + 1
                End If
                If sngStress = sngSmax Then Exit Do
                If bLogScale = True Then
                    sngStress = System.Math.Exp(System.Math.Log(sngStress) + sngStep)
                Else
                    sngStress = sngStress + sngStep
                End If
                If sngStress > sngSmax Then sngStress = sngSmax
            Loop
            ' The count can be smaller than ndigi when some samples give non-positive void ratios.
            Return lCount
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End Try
    End Function

    Private Shared Function Digi_VRS_Suction(svDataSource As SYMENIAFrontEndModelSource, ByVal dblCurrentStress As Double,
                                   ByVal x_values As ArrayList, ByVal y_values As ArrayList, currentSoil As OneSoil) As Integer
        Dim sngSuction As Double
        Dim aa As Double
        Dim da_ds As Double
        Dim vro As Double
        Dim sngVR As Double
        Dim sngStep As Double
        Dim sngSmin As Double = GRAPH_PROPERTIES.Suction_Min
        Dim sngSmax As Double = GRAPH_PROPERTIES.Suction_Max
        Dim bLogScale As Boolean = GRAPH_PROPERTIES.Suction_Log
        Dim lCount As Integer
        Dim ndigi As Integer = GRAPH_PROPERTIES.Digitized_Points

        If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            sngSmin = GeneralDEF.UNITS.ConvertUnits("stress", False, sngSmin)
            sngSmax = GeneralDEF.UNITS.ConvertUnits("stress", False, sngSmax)
        End If

        ' The same parameter and void-ratio checks as Digi_VRS_Stress apply. Here suction is the
        ' swept variable and stress is held fixed.
        If Not currentSoil.SoilSettings_SD_NEG.Get_VRSParameters(aa, da_ds) Then
            Return 0
        End If

        If Not currentSoil.SoilSettings_General.IsVoidRatioValid() Then
            Return 0
        End If
        vro = currentSoil.SoilSettings_General.VoidRatio

        Try
            If bLogScale = True Then
                sngStep = (System.Math.Log(sngSmax) - System.Math.Log(sngSmin)) / ndigi
            Else
                sngStep = (sngSmax - sngSmin) / ndigi
            End If

            sngSuction = sngSmin
            lCount = 0
            Do Until sngSuction > sngSmax Or lCount >= ndigi
                ' The argument order matches the stress sweep (suction first, then stress), so
                ' both curves come from one surface.
                sngVR = genu_VRS_G(sngSuction, dblCurrentStress, aa, da_ds, vro)
                If sngVR > 0 Then
                    x_values.Add(sngSuction)
                    y_values.Add(sngVR)
                    lCount = lCount + 1
                End If
                If sngSuction = sngSmax Then Exit Do
                If bLogScale = True Then
                    sngSuction = System.Math.Exp(System.Math.Log(sngSuction) + sngStep)
                Else
                    sngSuction = sngSuction + sngStep
                End If
                If sngSuction > sngSmax Then sngSuction = sngSmax
            Loop
            Return lCount
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End Try
    End Function

    Public Shared Function Digi_G6_Suction(svDataSource As SYMENIAFrontEndModelSource, ByVal dblSmean As Double, ByVal aSoil As OneSoil, ByRef x_values As ArrayList, ByRef y_values As ArrayList, ByVal Gtype As String) As Integer 'Digitize for the slope = VRS_G(Sr,smean) = de/dx

        ' Stays 0 if an exception is raised in the sampling loop, because the Catch block does not
        ' set a return value.
        Digi_G6_Suction = 0
        Dim dblCurrentSuction As Double

        Dim a As Double, b As Double, C As Double, d1 As Double, d2 As Double, d3 As Double
        Dim k As Double, p As Double
        Dim vr As Double
        'deny1.5:(Sr,sn=smean)
        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX AndAlso svDataSource.HasSVSolid() Then
            If Not aSoil.SeepSoilVU Is Nothing Then
                If Not aSoil.SeepSoilVU.Get_6Parameters(a, b, C, d1, d2, d3) Then
                    Return 0
                End If
            End If
        Else
            ' Outside that case, the model type picks the source. Gitirana loads k, p and the void
            ' ratio, Vu loads six parameters, and any other model returns 0.
            Select Case aSoil.SoilModelType
                Case Materials.SVSolid.MODEL_THEORY.NE_GITIRANA
                    If aSoil.SoilSettings_SD_NEG.Get_VRSParameters(k, p) = False Then Return 0
                    If aSoil.SoilSettings_General.IsVoidRatioValid() = False Then
                        Return 0
                    End If
                    vr = aSoil.SoilSettings_General.VoidRatio
                Case Materials.SVSolid.MODEL_THEORY.NE_VU
                    If aSoil.SoilSettings_SD_NEV.Get_6Parameters(a, b, C, d1, d2, d3) = False Then
                        Return 0
                    End If
                Case Else
                    Return 0
            End Select
        End If

        ' The lists are emptied only after parameters load, so a failed load leaves earlier curve
        ' data in place. Both lists must already exist.
        x_values.Clear()
        y_values.Clear()

        Dim dblSuctionMin As Double = GRAPH_PROPERTIES.Suction_Min
        Dim dblSuctionMax As Double = GRAPH_PROPERTIES.Suction_Max
        Dim bLogScale As Boolean = GRAPH_PROPERTIES.Suction_Log

        Dim ndigi As Integer = GRAPH_PROPERTIES.Digitized_Points

        If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            dblSuctionMin = GeneralDEF.UNITS.ConvertUnits("stress", False, dblSuctionMin)
            dblSuctionMax = GeneralDEF.UNITS.ConvertUnits("stress", False, dblSuctionMax)
        End If

        Try
            Dim dblSuctionStep As Double
            ' The log step needs positive limits, and ndigi sets the step size, as in the other
            ' sweeps.
            If bLogScale = True Then
                dblSuctionStep = (Math.Log(dblSuctionMax) - Math.Log(dblSuctionMin)) / ndigi
            Else
                dblSuctionStep = (dblSuctionMax - dblSuctionMin) / ndigi
            End If

            Dim g6 As Double
            dblCurrentSuction = dblSuctionMin
            Dim lCount As Integer = 0
            Do Until dblCurrentSuction > dblSuctionMax Or lCount >= ndigi
                ' The x value is added before the model is evaluated. Unlike the other sweeps, no
                ' positivity filter is applied, so every sampled suction is kept.
                x_values.Add(dblCurrentSuction)
                ' The formula is chosen by SoilModelType even when the parameters came from
                ' SeepSoilVU. The comparison with Gtype is case-sensitive: "denx" or "deny".
                Select Case aSoil.SoilModelType
                    Case Materials.SVSolid.MODEL_THEORY.NE_GITIRANA
                        If Gtype = "denx" Then
                            g6 = genu_G_DEDX(dblCurrentSuction, dblSmean, k, p, vr)
                            y_values.Add(g6)
                        ElseIf Gtype = "deny" Then
                            g6 = genu_G_DEDY(dblCurrentSuction, dblSmean, k, p, vr)
                            y_values.Add(g6)
                        End If
                    Case Materials.SVSolid.MODEL_THEORY.NE_VU
                        If Gtype = "denx" Then
                            g6 = genu_V6P_DENX(dblCurrentSuction, dblSmean, a, b, C, d1, d2, d3)
                            y_values.Add(g6)
                        ElseIf Gtype = "deny" Then
                            g6 = genu_V6P_DENY(dblCurrentSuction, dblSmean, a, b, C, d1, d2, d3)
                            y_values.Add(g6)
                        End If
                    Case Else
                End Select
                ' The same exact-maximum exit and clamp ensure the final sample sits on
                ' dblSuctionMax.
                If dblCurrentSuction = dblSuctionMax Then Exit Do
                If bLogScale = True Then
                    dblCurrentSuction = Math.Exp(System.Math.Log(dblCurrentSuction) + dblSuctionStep)
                Else
                    dblCurrentSuction = dblCurrentSuction + dblSuctionStep
                End If
                If dblCurrentSuction > dblSuctionMax Then dblCurrentSuction = dblSuctionMax

            Loop
            ' The result is the list length, which here equals the number of points sampled.
            Return x_values.Count
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.ToString, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors Digi_G6_Suction with stress as the swept variable and suction held at dblSuction.
    ''' </summary>
    Public Shared Function Digi_G6_Stress(svDataSource As SYMENIAFrontEndModelSource, ByVal dblSuction As Double, ByVal aSoil As OneSoil, ByRef x_values As ArrayList, ByRef y_values As ArrayList, ByVal Gtype As String) As Integer 'Digitize for denx2.5:(Sr=suction,sn)= DVS_G(Sr,sn)=de/dlogx
        'Digitize for deny1.5:(Sr,sn=smean) = dVS_G(Sr,sn)=de/dlogy
        Digi_G6_Stress = 0
        Dim a As Double, b As Double, C As Double, d1 As Double, d2 As Double, d3 As Double
        Dim k As Double, p As Double
        Dim vr As Double
        ' Parameter loading follows the same rules as Digi_G6_Suction, including the SVFLUX branch
        ' that takes values from SeepSoilVU.
        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX AndAlso svDataSource.HasSVSolid() Then
            If Not aSoil.SeepSoilVU Is Nothing Then
                If Not aSoil.SeepSoilVU.Get_6Parameters(a, b, C, d1, d2, d3) Then
                    Return 0
                End If
            End If
        Else
            Select Case aSoil.SoilModelType
                Case Materials.SVSolid.MODEL_THEORY.NE_GITIRANA
                    If aSoil.SoilSettings_SD_NEG.Get_VRSParameters(k, p) = False Then Return 0
                    If aSoil.SoilSettings_General.IsVoidRatioValid() = False Then
                        Return 0
                    End If
                    vr = aSoil.SoilSettings_General.VoidRatio
                Case Materials.SVSolid.MODEL_THEORY.NE_VU
                    If aSoil.SoilSettings_SD_NEV.Get_6Parameters(a, b, C, d1, d2, d3) = False Then
                        Return 0
                    End If
                Case Else
                    Return 0
            End Select
        End If

        ' As in the suction version, clearing happens only once the parameters are available.
        x_values.Clear()
        y_values.Clear()

        Dim sngStep As Double
        Dim sngStress As Double
        ' The stress axis again borrows the suction range limits and the log setting.
        Dim dblStressMin As Double = GRAPH_PROPERTIES.Suction_Min
        Dim dblStressMax As Double = GRAPH_PROPERTIES.Suction_Max
        Dim bLogScale As Boolean = GRAPH_PROPERTIES.Suction_Log
        Dim ndigi As Integer = GRAPH_PROPERTIES.Digitized_Points

        If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            dblStressMin = GeneralDEF.UNITS.ConvertUnits("stress", False, dblStressMin)
            dblStressMax = GeneralDEF.UNITS.ConvertUnits("stress", False, dblStressMax)
        End If

        Try
            If bLogScale = True Then
                sngStep = (Math.Log(dblStressMax) - Math.Log(dblStressMin)) / ndigi
            Else
                sngStep = (dblStressMax - dblStressMin) / ndigi
            End If

            Dim g6 As Double
            sngStress = dblStressMin
            Dim lCount As Integer = 0
            Do Until sngStress > dblStressMax Or lCount >= ndigi
                x_values.Add(sngStress)

                ' The argument order is (suction, stress), so the suction and stress sweeps read
                ' the same derivative surface along different axes.
                Select Case aSoil.SoilModelType
                    Case Materials.SVSolid.MODEL_THEORY.NE_GITIRANA
                        If Gtype = "denx" Then
                            g6 = genu_G_DEDX(dblSuction, sngStress, k, p, vr)
                            y_values.Add(g6)
                        ElseIf Gtype = "deny" Then
                            g6 = genu_G_DEDY(dblSuction, sngStress, k, p, vr)
                            y_values.Add(g6)
                        End If
                    Case Materials.SVSolid.MODEL_THEORY.NE_VU
                        If Gtype = "denx" Then
                            g6 = genu_V6P_DENX(dblSuction, sngStress, a, b, C, d1, d2, d3)
                            y_values.Add(g6)
                        ElseIf Gtype = "deny" Then
                            g6 = genu_V6P_DENY(dblSuction, sngStress, a, b, C, d1, d2, d3)
                            y_values.Add(g6)
                        End If
                    Case Else
                End Select
                If sngStress = dblStressMax Then Exit Do
                If bLogScale = True Then
                    sngStress = Math.Exp(System.Math.Log(sngStress) + sngStep)
                Else
                    sngStress = sngStress + sngStep
                End If
                If sngStress > dblStressMax Then sngStress = dblStressMax


            Loop
            ' Returns the list length. An exception leaves the return at 0.
            Return x_values.Count
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.ToString, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Sweeps stress at a fixed suction. It plots either the six-parameter value from SeepSoilVU
    ''' directly or, when theVar is VWC, that value converted to volumetric water content.
    ''' </summary>
    Private Shared Function Digi_V6P_SVFluxStress(svDataSource As SYMENIAFrontEndModelSource, ByVal dblSuction As Double, ByVal aSoil As OneSoil, ByVal theVar As COUPLEDGRAPHVAR, ByVal x_values As ArrayList, ByVal y_values As ArrayList) As Integer
        Dim sngV6 As Double
        Dim sngStress As Double
        Dim sngStep As Double
        Dim sngSmin As Double = GRAPH_PROPERTIES.Suction_Min
        Dim sngSmax As Double = GRAPH_PROPERTIES.Suction_Max
        Dim bLogScale As Boolean = GRAPH_PROPERTIES.Suction_Log
        Dim lCount As Integer
        Dim ndigi As Integer = GRAPH_PROPERTIES.Digitized_Points

        'Get volumetric water content parameters
        Dim vr0 As Double, vr30 As Double, ce As Double, alfa As Double, n As Double, m As Double

        ' SeepSoilVU supplies the plotted curve in both modes, so it must load for anything to be
        ' drawn.
        If Not aSoil.SeepSoilVU.Get_6Parameters(vr0, vr30, ce, alfa, n, m) Then
            Return 0
        End If

        Dim vu_vr0 As Double, vu_vr30 As Double, vu_ce As Double, vu_alfa As Double, vu_n As Double, vu_m As Double
        Dim k As Double
        Dim p As Double
        Dim vrInitial As Double

        ' The solid-model parameters are loaded only for VWC. The Case Else return guarantees that
        ' vr is assigned inside the loop whenever VWC is requested.
        If theVar = COUPLEDGRAPHVAR.VWC Then
            Select Case aSoil.SoilModelType
                Case Materials.SVSolid.MODEL_THEORY.NE_GITIRANA
                    If aSoil.SoilSettings_SD_NEG.Get_VRSParameters(k, p) = False Then Return 0
                    If aSoil.SoilSettings_General.IsVoidRatioValid() = False Then
                        Return 0
                    End If
                    vrInitial = aSoil.SoilSettings_General.VoidRatio
                Case Materials.SVSolid.MODEL_THEORY.NE_VU
                    If aSoil.SoilSettings_SD_NEV.Get_6Parameters(vu_vr0, vu_vr30, vu_ce, vu_alfa, vu_n, vu_m) = False Then Return 0
                Case Else
                    Return 0
            End Select
        End If

        Dim vr As Double
        Dim dblVWC As Double = Double.NaN
        If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            sngSmin = GeneralDEF.UNITS.ConvertUnits("stress", False, sngSmin)
            sngSmax = GeneralDEF.UNITS.ConvertUnits("stress", False, sngSmax)
        End If

        Try
            If bLogScale = True Then
                sngStep = (System.Math.Log(sngSmax) - System.Math.Log(sngSmin)) / ndigi
            Else
                sngStep = (sngSmax - sngSmin) / ndigi
            End If

            sngStress = sngSmin
            lCount = 0
            Do Until sngStress > sngSmax Or lCount >= ndigi
                ' Non-positive values are skipped before any VWC conversion, so they never appear
                ' in either mode.
                sngV6 = genu_V6P(dblSuction, sngStress, vr0, vr30, ce, alfa, n, m)
                If sngV6 > 0 Then

                    x_values.Add(sngStress)
                    If theVar = COUPLEDGRAPHVAR.VWC Then
                        Select Case aSoil.SoilModelType
                            Case Materials.SVSolid.MODEL_THEORY.NE_GITIRANA
                                ' The void ratio at this stress comes from the solid model:
                                ' genu_VRS_G for Gitirana, or genu_V6P with the solid model's own
                                ' six parameters for Vu.
                                vr = genu_VRS_G(dblSuction, sngStress, k, p, vrInitial)
                            Case Materials.SVSolid.MODEL_THEORY.NE_VU
                                vr = genu_V6P(dblSuction, sngStress, vu_vr0, vu_vr30, vu_ce, vu_alfa, vu_n, vu_m)
                        End Select
                        ' The value is multiplied by vr/(1+vr), the porosity for void ratio vr.
                        ' For example, 0.8 with vr = 0.6 gives 0.8 × 0.6/1.6 = 0.3.
                        dblVWC = sngV6 * (vr / (1 + vr))
                        y_values.Add(dblVWC)
                    Else
                        y_values.Add(sngV6)
                    End If

                    lCount = lCount + 1
                End If
                If sngStress = sngSmax Then Exit Do
                If bLogScale = True Then
                    sngStress = System.Math.Exp(System.Math.Log(sngStress) + sngStep)
                Else
                    sngStress = sngStress + sngStep
                End If
                If sngStress > sngSmax Then sngStress = sngSmax


            Loop
            ' Counts only the accepted points, which are the ones with a positive value from
            ' genu_V6P.
            Return lCount
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.ToString, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Plots void ratio against stress at a fixed suction, using the Vu parameters from
    ''' SoilSettings_SD_NEV rather than from SeepSoilVU.
    ''' </summary>
    Private Shared Function Digi_V6P_VoidRatiovsStress(svDataSource As SYMENIAFrontEndModelSource, ByVal dblSuction As Double, ByVal aSoil As OneSoil, ByVal x_values As ArrayList, ByVal y_values As ArrayList) As Integer

        Dim dblV6 As Double
        Dim dblStep As Double
        Dim dblSmin As Double = GRAPH_PROPERTIES.Suction_Min
        Dim dblSmax As Double = GRAPH_PROPERTIES.Suction_Max
        Dim bLogScale As Boolean = GRAPH_PROPERTIES.Suction_Log
        Dim lCount As Integer
        Dim ndigi As Integer = GRAPH_PROPERTIES.Digitized_Points

        Dim vr0 As Double, vr30 As Double, ce As Double, alfa As Double, n As Double, m As Double
        ' A failed parameter load returns 0 before the unit conversion or any list change.
        If aSoil.SoilSettings_SD_NEV.Get_6Parameters(vr0, vr30, ce, alfa, n, m) = False Then Return 0

        If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            dblSmin = GeneralDEF.UNITS.ConvertUnits("stress", False, dblSmin)
            dblSmax = GeneralDEF.UNITS.ConvertUnits("stress", False, dblSmax)
        End If

        Try
            If bLogScale = True Then
                dblStep = (System.Math.Log(dblSmax) - System.Math.Log(dblSmin)) / ndigi
            Else
                dblStep = (dblSmax - dblSmin) / ndigi
            End If

            Dim dblStress As Double = dblSmin
            lCount = 0
            ' The loop ends after ndigi positive points or once the clamped maximum stress has
            ' been evaluated.
            Do Until dblStress > dblSmax Or lCount >= ndigi
                dblV6 = genu_V6P(dblSuction, dblStress, vr0, vr30, ce, alfa, n, m)
                ' Only positive void ratios are stored. Skipped samples do not use up the ndigi
                ' budget.
                If dblV6 > 0 Then
                    x_values.Add(dblStress)
                    y_values.Add(dblV6)
                    lCount = lCount + 1
                End If
                If dblStress = dblSmax Then Exit Do
                If bLogScale = True Then
                    dblStress = System.Math.Exp(System.Math.Log(dblStress) + dblStep)
                Else
                    dblStress = dblStress + dblStep
                End If
                If dblStress > dblSmax Then dblStress = dblSmax


            Loop
            ' Returns the number of stored points. The catch path reports the exception and
            ' returns 0, leaving any points already appended in the lists.
            Return lCount
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.ToString, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Return 0
        End Try
    End Function

#End Region

End Class
End Namespace
