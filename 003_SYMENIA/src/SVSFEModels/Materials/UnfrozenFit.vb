Namespace SVSFEModels.Materials
    ''' <summary>
    ''' Soil-freezing curve used by the unfrozen water content fits: the Peltatra and Xing curve
    ''' (ThermalHelper.genu_1) read at the suction pParam·|T| of a temperature T below 0, times the
    ''' saturated water content. The parameter derivatives follow the sign of ThermalHelper.pa_1.
    ''' </summary>
    Public Class UnfrozenFit

        Private Shared Function Suction(ByVal temperature As Double, ByVal pParam As Double) As Double
            If temperature >= 0 Then Return 0
            Return pParam * Math.Abs(temperature)
        End Function

        Public Shared Function genu_f(ByVal temperature As Double, ByVal pParam As Double, ByVal thetaS As Double, ByVal a As Double, ByVal n As Double, ByVal m As Double, ByVal hr As Double, ByVal unitType As GeneralDEF.UNIT_TYPE) As Double
            Return thetaS * ThermalHelper.genu_1(Suction(temperature, pParam), a, n, m, hr, unitType)
        End Function

        Public Shared Function pa_f(ByVal temperature As Double, ByVal pParam As Double, ByVal thetaS As Double, ByVal a As Double, ByVal n As Double, ByVal m As Double, ByVal hr As Double, ByVal unitType As GeneralDEF.UNIT_TYPE) As Double
            Return thetaS * ThermalHelper.pa_1(Suction(temperature, pParam), a, n, m, hr, unitType)
        End Function

        Public Shared Function pn_f(ByVal temperature As Double, ByVal pParam As Double, ByVal thetaS As Double, ByVal a As Double, ByVal n As Double, ByVal m As Double, ByVal hr As Double, ByVal unitType As GeneralDEF.UNIT_TYPE) As Double
            Return thetaS * ThermalHelper.pn_1(Suction(temperature, pParam), a, n, m, hr, unitType)
        End Function

        Public Shared Function pm_f(ByVal temperature As Double, ByVal pParam As Double, ByVal thetaS As Double, ByVal a As Double, ByVal n As Double, ByVal m As Double, ByVal hr As Double, ByVal unitType As GeneralDEF.UNIT_TYPE) As Double
            Return thetaS * ThermalHelper.pm_1(Suction(temperature, pParam), a, n, m, hr, unitType)
        End Function

        ''' <summary>
        ''' Black PTF unfrozen water curve: the soil's SWCC (Unfrozen_Black_PTF.Unfrozen_Fit_Type,
        ''' read as in SYMENIAGraphRoutines with GeneralCode.genu_vwc) at the suction pParam·|T|,
        ''' pParam being Unfrozen_Parameter as in the fits above. The graph suction range
        ''' (GRAPH_PROPERTIES, log spaced) gives temperatures from −Suction_Min/pParam down.
        ''' Cooling and warming use the same curve. Returns the number of points; 0 with
        ''' ErrMessage when θs or the SWCC parameters are missing.
        ''' </summary>
        Public Shared Function Digi_Unfrozen_Total(ByVal curSoil As OneSoil, ByVal method As SVHeat.SFCC_METHOD, ByRef temps As List(Of Double), ByRef vwcs As List(Of Double),
                                                   ByRef ErrMessage As String, ByRef Iterations As Integer, ByRef ErrAFC As String, ByRef ErrNFC As String,
                                                   ByRef DigiResult1 As Integer, ByRef DigiResult2 As Integer, ByRef DigiResult3 As Integer) As Integer
            If temps Is Nothing Then temps = New List(Of Double) Else temps.Clear()
            If vwcs Is Nothing Then vwcs = New List(Of Double) Else vwcs.Clear()
            If curSoil Is Nothing OrElse curSoil.UnfrozenWaterContent Is Nothing OrElse curSoil.UnfrozenWaterContent.Unfrozen_Black_PTF Is Nothing Then Return 0
            Dim swccMethod As SVFlux.SWCC.SWCC_METHOD = curSoil.UnfrozenWaterContent.Unfrozen_Black_PTF.Unfrozen_Fit_Type
            Dim pParam As Double = curSoil.UnfrozenWaterContent.Unfrozen_Parameter
            Dim thetaS, thetaR, p1, p2, p3, p4 As Double
            If Not GeneralCode.Get_Theta_S(curSoil, False, thetaS) OrElse Not GeneralCode.Find_Param(swccMethod, curSoil, -1, False, p1, p2, p3, p4) OrElse pParam <= 0 Then
                ErrMessage = "SWCC fit parameters are missing for " & curSoil.SoilName
                Return 0
            End If
            ' genu_vwc takes θr after the method's parameters: fourth for van Genuchten, third for the two-parameter curves.
            GeneralCode.Get_ResidualVWC(swccMethod, curSoil, False, -1, False, thetaR)
            Select Case swccMethod
                Case SVFlux.SWCC.SWCC_METHOD.vanGenuchten : p4 = thetaR
                Case SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem, SVFlux.SWCC.SWCC_METHOD.Burdine, SVFlux.SWCC.SWCC_METHOD.Gardner, SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey : p3 = thetaR
            End Select
            Dim n As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points
            Dim lMin As Double = Math.Log10(SYMENIAGraphRoutines.GRAPH_PROPERTIES.Suction_Min)
            Dim lMax As Double = Math.Log10(SYMENIAGraphRoutines.GRAPH_PROPERTIES.Suction_Max)
            For i As Integer = 0 To n - 1
                Dim psi As Double = 10 ^ (lMin + (lMax - lMin) * i / (n - 1))
                temps.Add(-psi / pParam)
                vwcs.Add(GeneralCode.genu_vwc(psi, p1, p2, p3, p4, 1000000.0, swccMethod, thetaS))
            Next
            DigiResult1 = n
            Return n
        End Function

        ''' <summary>Sum of squared residuals of measured points against a digitized curve (GeneralCode.Squared_Residual).</summary>
        Public Shared Function Squared_Residual(ByVal nFit As Integer, ByVal nData As Integer, ByVal xFit As IList(Of Double), ByVal yFit As IList(Of Double),
                                                ByVal xData As IList(Of Double), ByVal yData As IList(Of Double), ByVal scaleFlag As Integer) As Double
            Return GeneralCode.Squared_Residual(nFit, nData, xFit, yFit, xData, yData, scaleFlag)
        End Function
    End Class
End Namespace
