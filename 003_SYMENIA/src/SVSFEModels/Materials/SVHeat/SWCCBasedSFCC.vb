' Derives the unfrozen volumetric water content of a freezing soil from the soil's water
' characteristic curve. The temperature below freezing is turned into a suction, and the curve is
' read at that suction. CalculateUVWC does the reading, either from a closed-form curve chosen by
' method or, for the two-point method, from a digitized table cached in x_values and y_values.
' That table is rebuilt only when check2PointMaterial sees new parameters. CalculateM2I
' differentiates CalculateUVWC numerically in temperature and so shares the same cache, which one
' instance reused across different soils rebuilds whenever their parameters differ.
Imports SYMENIA.SVSFEModels.Materials

Namespace SVSFEModels.Materials.SVHeat

    <Serializable>
    Public Class SWCCBasedSFCC
        Private curSwccMethod As SVFlux.SWCC.SWCC_METHOD
        ''' <summary>
        ''' Suction and water-content samples of the digitized two-point curve; they stay empty
        ''' until the first two-point calculation and are sorted after each rebuild.
        ''' </summary>
        Private x_values As List(Of Double)
        Private y_values As List(Of Double)
        ''' <summary>
        ''' The last two-point parameters used to build x_values and y_values; check2PointMaterial
        ''' compares new input against these four fields.
        ''' </summary>
        Private _dblAEV As Double
        Private _dblAEVSat As Double
        Private _dblResidualSat As Double
        Private _dblResidualSuction As Double

        Public Sub New()
            x_values = New List(Of Double)()
            y_values = New List(Of Double)()
            curSwccMethod = SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing
        End Sub

        Public Property SwccMethod As SVFlux.SWCC.SWCC_METHOD
            Get
                Return curSwccMethod
            End Get
            Set(value As SVFlux.SWCC.SWCC_METHOD)
                curSwccMethod = value
            End Set
        End Property

        ''' <summary>
        ''' Returns True when all four values equal the cached ones, so the stored curve can be
        ''' reused. Otherwise it records the new values and returns False, telling the caller to
        ''' rebuild. False is reported only once per change, so the rebuild must follow immediately.
        ''' </summary>
        Private Function check2PointMaterial(dblAEV As Double, dblAEVSat As Double, dblResidualSat As Double, dblResidualSuction As Double) As Boolean
            Dim result As Boolean
            If dblAEV = _dblAEV AndAlso dblAEVSat = _dblAEVSat AndAlso dblResidualSat = _dblResidualSat AndAlso dblResidualSuction = _dblResidualSuction Then
                result = True
            Else
                _dblAEV = dblAEV
                _dblAEVSat = dblAEVSat
                _dblResidualSat = dblResidualSat
                _dblResidualSuction = dblResidualSuction
                result = False
            End If
            Return result
        End Function

        Public Function CalculateM2I(currentSoil As OneSoil, temperature As Double, m2f As Double) As Double
            ' Zero is shifted slightly so that the step below is not zero, which would make the
            ' division fail; with 1e-10 the step becomes -1e-13.
            If temperature = 0 Then
                temperature = 0.0000000001
            End If
            ' The step is always negative, so the samples move down, away from the freezing point.
            ' For example, at -2 the step is -0.002 and the samples are -2, -2.002, -2.004 and -2.006.
            Dim stepSize As Double = -Math.Abs(temperature) / 1000
            ' The curve method is taken from the soil's own settings rather than from a parameter,
            ' so every sample uses the soil's chosen curve.
            Dim method As SVFlux.SWCC.SWCC_METHOD = currentSoil.SoilSettings_SVFlux.swccMethod
            Dim uvwc0 As Double = CalculateUVWC(currentSoil, method, temperature, m2f)
            Dim uvwc1 As Double = CalculateUVWC(currentSoil, method, temperature + stepSize, m2f)
            Dim uvwc2 As Double = CalculateUVWC(currentSoil, method, temperature + 2 * stepSize, m2f)
            Dim uvwc3 As Double = CalculateUVWC(currentSoil, method, temperature + 3 * stepSize, m2f)
            ' Four-point one-sided difference with weights -11/6, 3, -3/2 and 1/3, accurate to
            ' third order in the step; dividing by the negative step gives dUVWC/dT, and Abs
            ' returns its magnitude whatever its sign.
            Return Math.Abs((-1.8333333333333333 * uvwc0 + 3 * uvwc1 - 1.5 * uvwc2 + 0.33333333333333331 * uvwc3) / stepSize)
        End Function

        ''' <summary>
        ''' Expects x sorted ascending and non-empty, since x(0) is read first. Inputs at or below
        ''' the first x return the first y, and inputs at or above the last x return the last y, so
        ''' the curve is held flat outside its range. Inside the range, the first pair with x(index)
        ''' &lt;= x_input &lt; x(index+1) is interpolated. The final 0 is reached only when no pair
        ''' brackets the input, as with NaN, which fails every comparison.
        ''' </summary>
        Private Function LinearInterpolate(x As List(Of Double), y As List(Of Double), x_input As Double) As Double
            Dim result As Double
            If x_input <= x(0) Then
                result = y(0)
            ElseIf x_input >= x(x.Count - 1) Then
                result = y(y.Count - 1)
            Else
                For index As Integer = 0 To x.Count - 2
                    If x_input >= x(index) AndAlso x_input < x(index + 1) Then
                        Return GeneralCode.InterpolateLinear(y(index), y(index + 1), x(index), x(index + 1), x_input)
                    End If
                Next
                result = 0
            End If
            Return result
        End Function

        ''' <summary>
        ''' Above the soil freezing point the soil counts as unfrozen, and the saturated water
        ''' content is returned, or 0 if it cannot be read. At or below the freezing point,
        ''' temperature becomes suction through the factor m2f. The result starts at 0 and stays 0
        ''' whenever a required parameter lookup fails.
        ''' </summary>
        Public Function CalculateUVWC(currentSoil As OneSoil, theswccMethod As SVFlux.SWCC.SWCC_METHOD, temperature As Double, m2f As Double) As Double
            Dim residualVWC, param1, param2, param3, param4, param5, param6, param7, param8, param9, param10, param11, param12, param13, thetaS, aev, aevSat, residualSat, residualSuction As Double
            Dim result As Double
            Dim suction As Double
            Dim suctionMax As Double = SYMENIAGraphRoutines.GRAPH_PROPERTIES.Suction_Max
            ' For imperial soils suctionMax is converted with the stress conversion; only the
            ' PeltatraAndXing curve uses it.
            If currentSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                suctionMax = GeneralDEF.UNITS.ConvertUnits("stress", False, suctionMax)
            End If
            If temperature > currentSoil.SoilSettings_SVHeat.SoilFreezingPoint Then
                If GeneralCode.Get_Theta_S(currentSoil, True, thetaS) Then
                    result = thetaS
                Else
                    result = 0
                End If
            Else
                ' Imperial suction uses the depression below the freezing point, while metric
                ' suction uses the temperature itself; for example, m2f 1250 at -2 gives a suction
                ' of 2500.
                If currentSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                    suction = Math.Abs(m2f * (currentSoil.SoilSettings_SVHeat.SoilFreezingPoint.Value - temperature))
                Else
                    suction = Math.Abs(m2f * temperature)
                End If
                result = 0
                If theswccMethod = SVFlux.SWCC.SWCC_METHOD.Peltatra2PointMethod Then
                    GeneralCode.Get_SuctionCutoff(SVFlux.SWCC.SWCC_METHOD.Peltatra2PointMethod, currentSoil)
                    If GeneralCode.Get_Theta_S(currentSoil, True, thetaS) Then
                        Dim unused1, unused2, unused3, unused4, unused5, unused6, unused7, unused8, unused9 As Double
                        If GeneralCode.Find_Param(10, currentSoil, -1, True, aev, aevSat, residualSat, residualSuction, unused1, unused2, unused3, unused4, unused5, unused6, unused7, unused8, unused9) Then
                            ' The digitized curve is rebuilt and sorted only when the four
                            ' parameters have changed since the last build; otherwise the cached
                            ' table is interpolated directly.
                            If Not check2PointMaterial(aev, aevSat, residualSat, residualSuction) Then
                                SYMENIAGraphRoutines.Digi_SWCCPeltatra2Point(currentSoil.SoilUnit, currentSoil, x_values, y_values, currentSoil.SeepSoilF2PM.DataPoints, True)
                                ' The table is sorted before interpolation because
                                ' LinearInterpolate expects x_values in ascending order.
                                SYMENIA.SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                            End If
                            result = LinearInterpolate(x_values, y_values, suction)
                        End If
                    End If
                ElseIf GeneralCode.Get_Theta_S(currentSoil, True, thetaS) AndAlso GeneralCode.Get_ResidualVWC(theswccMethod, currentSoil, False, 0, False, residualVWC) Then
                    If GeneralCode.Find_Param(theswccMethod, currentSoil, -1, False, param1, param2, param3, param4, param5, param6, param7, param8, param9, param10, param11, param12, param13) Then
                        ' This test reads the soil's own method rather than theswccMethod, so a
                        ' bimodal soil always uses SWCC_Bi whatever method is passed in.
                        If currentSoil.SoilSettings_SVFlux.swccMethod = SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal Then
                            result = GeneralCode.SWCC_Bi(suction, thetaS, param7, param1, param2, param3, param4, param5, param6, param8, currentSoil.SoilUnit)
                        Else
                            Select Case theswccMethod
                                Case SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing
                                    result = GeneralCode.genu_1_vwc(suction, param1, param2, param3, param4, suctionMax, thetaS)
                                Case SVFlux.SWCC.SWCC_METHOD.vanGenuchten
                                    result = GeneralCode.genu_2_vwc(suction, param1, param2, param3, residualVWC, thetaS)
                                Case SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                                    result = GeneralCode.genu_3_vwc(suction, param1, param2, residualVWC, thetaS)
                                Case SVFlux.SWCC.SWCC_METHOD.Burdine
                                    result = GeneralCode.genu_4_vwc(suction, param1, param2, residualVWC, thetaS)
                                Case SVFlux.SWCC.SWCC_METHOD.Gardner
                                    result = GeneralCode.genu_5_vwc(suction, param1, param2, residualVWC, thetaS)
                                Case SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey
                                    result = GeneralCode.genu_12_vwc(suction, param1, param2, residualVWC, thetaS)
                                Case SVFlux.SWCC.SWCC_METHOD.GitiranaAndPeltatra
                                    result = GeneralCode.genu_15_vwc(suction, param1, param2, param3, param4, thetaS)
                                ' Any method not listed shows a modal error box to the user and
                                ' yields 0.
                                Case Else
                                    MessageBox.Show(GlobalSettings.Language.Translate("WrongCurveIndex", Nothing, Nothing, Nothing, Nothing, Nothing), "genu", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                                    result = 0
                            End Select
                        End If
                    End If
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' Succeeds only for a non-null soil whose own curve-method parameters can be found; the
        ''' parameter values themselves are discarded.
        ''' </summary>
        Public Function Validate(curSoil As OneSoil) As Boolean
            Dim result As Boolean
            Dim param1, param2, param3, param4, param5, param6, param7, param8, param9, param10, param11, param12, param13 As Double
            If curSoil Is Nothing Then
                result = False
            Else
                Dim method As SVFlux.SWCC.SWCC_METHOD = curSoil.SoilSettings_SVFlux.swccMethod
                result = GeneralCode.Find_Param(method, curSoil, -1, True, param1, param2, param3, param4, param5, param6, param7, param8, param9, param10, param11, param12, param13)
            End If
            Return result
        End Function

        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
        End Sub
    End Class

End Namespace
