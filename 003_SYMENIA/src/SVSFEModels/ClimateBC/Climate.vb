' Holds shared climate helpers: a freezing-point cutoff per unit system, a Penman
' potential-evaporation series built from six climate inputs, option lists for the climate input
' editors, and filters over the model's climate boundary conditions (CBCs). CalEvapo_Penman finds
' the earliest final time among its inputs, builds a common time grid below it, and resamples
' every input onto that grid with LinearInterPolation before evaluating the formula point by
' point. The option builders choose entries from the selected solver, the model time unit and the
' developer license. The CBC filters all start from Get_SingleAppliedCBCcount, and
' GetAppliedCBCListWithSVFluxEvapORSVHeat supplies the CBCs for the air-temperature check and the
' index selectors.
Option Strict Off 'RelaxedDelegateConversion is On

Imports SYMENIA.GlobalSettings
Imports SYMENIA.SVSIO
Imports SYMENIA.SYMENIAAuthorization

Namespace SVSFEModels.ClimateBC

'*************************************************************************


''' <summary>
''' Summary description for Climate.
''' </summary>
'''

<Serializable()>
Partial Public Class Climate

    Public Const NEW_METHOD_FOR_REPEAT_DATA As Boolean = True 'decided by educational users
    ''' <summary>
    ''' The metric cutoff sits 0.1 degree above 0 °C and the imperial one 0.1 degree above 32 °F, so
    ''' each lies just above freezing on its own scale.
    ''' </summary>
    Public Const FREEZINGPOINTCUTOFF_METRIC As Double = 0.1
    Public Const FREEZINGPOINTCUTOFF_IMPERIAL As Double = 32.1


    'Note!!!!!
    'For all variables defined in EBC_VariableList,
    'Tmin is defined as Tmin=theClimate.minValue-dTemp
    'Tmax is defined as Tmax=theClimate.maxValue+dTemp
    'Here dTemp is set to be 20 degree Celsius (Maybe 10 is appropriate)

    Public Shared Function Get_FreezingPointCutoff(UnitType As GeneralDEF.UNIT_TYPE) As String
        ' Every unit type other than METRIC gets the imperial value. Double.ToString follows the
        ' current culture, so the decimal separator in the returned text can vary.
        If UnitType = GeneralDEF.UNIT_TYPE.METRIC Then
            Return FREEZINGPOINTCUTOFF_METRIC.ToString
        Else
            Return FREEZINGPOINTCUTOFF_IMPERIAL.ToString
        End If
    End Function

    'inputList.count>=2
    Private Shared Function LinearInterPolation(ByVal inputList As List(Of PE_DATA), ByVal timeList As List(Of Double)) As List(Of PE_DATA)
        ' Resamples a series onto the requested times, assuming inputList is sorted by ascending
        ' time. A time before the first sample takes the first value. A time equal to a sample
        ' takes that value. A time inside (t_j, t_j+1] is interpolated. A time after the last
        ' sample matches no interval and is dropped, so the result can be shorter than timeList.
        ' With fewer than two inputs the result is empty.
        Dim result As New List(Of PE_DATA)
        Dim i As Int32
        Dim j As Int32
        Dim x As Double
        result.Clear()
        If inputList.Count >= 2 Then
            For i = 0 To timeList.Count - 1
                For j = 0 To inputList.Count - 2
                    If j = 0 Then
                        ' This check runs only on the first interval, so values are held flat
                        ' before the start of the data and are never extrapolated.
                        If timeList.Item(i) < inputList.Item(j).time Then
                            Dim newTime_PEData As New PE_DATA
                            newTime_PEData.time = timeList.Item(i)
                            newTime_PEData.value = inputList.Item(j).value
                            result.Add(newTime_PEData)
                            Exit For
                        End If
                    End If
                    ' The equality test comes before the interval test. Two consecutive samples
                    ' with the same time can never satisfy t_j < t <= t_j+1, so the division below
                    ' never gets a zero width.
                    If timeList.Item(i) = inputList.Item(j).time Then
                        Dim newTime_PEData As New PE_DATA
                        newTime_PEData.time = inputList.Item(j).time
                        newTime_PEData.value = inputList.Item(j).value
                        result.Add(newTime_PEData)
                        Exit For
                    ElseIf (timeList.Item(i) > inputList.Item(j).time) AndAlso timeList.Item(i) <= inputList.Item(j + 1).time Then
                        ' x is the fractional position inside the interval. Inputs (0, 10) and
                        ' (10, 20) with requested time 2.5 give x = 0.25 and value 0.25 * 10 + 10
                        ' = 12.5.
                        x = (timeList.Item(i) - inputList.Item(j).time) / (inputList.Item(j + 1).time - inputList.Item(j).time)
                        Dim newTime_PEData As New PE_DATA
                        newTime_PEData.time = timeList.Item(i)
                        newTime_PEData.value = x * (inputList.Item(j + 1).value - inputList.Item(j).value) + inputList.Item(j).value
                        result.Add(newTime_PEData)
                        Exit For
                    End If
                Next
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the largest of the six values. Seeding with tTair is safe because tTair is also in
    ''' the list.
    ''' </summary>
    Private Shared Function getmaxTime(ByVal tTair As Double, ByVal twind As Double, ByVal tRH As Double, ByVal tRa As Double, ByVal tn_N As Double, ByVal tr As Double) As Double
        Dim i As Int32
        Dim maxValue As Double
        Dim dummylist As New List(Of Double)
        dummylist.Add(tTair)
        dummylist.Add(twind)
        dummylist.Add(tRH)
        dummylist.Add(tRa)
        dummylist.Add(tn_N)
        dummylist.Add(tr)
        maxValue = tTair
        For i = 0 To dummylist.Count - 1
            If dummylist.Item(i) > maxValue Then
                maxValue = dummylist.Item(i)
            End If
        Next
        Return maxValue
    End Function

    ''' <summary>
    ''' Returns the smallest of the six values. CalEvapo_Penman uses it to find the earliest final
    ''' time, the last instant at which every input series has data.
    ''' </summary>
    Private Shared Function getminTime(ByVal tTair As Double, ByVal twind As Double, ByVal tRH As Double, ByVal tRa As Double, ByVal tn_N As Double, ByVal tr As Double) As Double
        Dim i As Int32
        Dim minValue As Double
        Dim dummylist As New List(Of Double)
        dummylist.Add(tTair)
        dummylist.Add(twind)
        dummylist.Add(tRH)
        dummylist.Add(tRa)
        dummylist.Add(tn_N)
        dummylist.Add(tr)
        minValue = tTair
        For i = 0 To dummylist.Count - 1
            If dummylist.Item(i) < minValue Then
                minValue = dummylist.Item(i)
            End If
        Next
        Return minValue
    End Function

    ''' <summary>
    ''' Resamples each input series onto a shared grid, then applies the Penman form point by point:
    ''' a radiation term and a wind-driven drying term combined with weights. The caller's six lists
    ''' are overwritten in place with their resampled versions. minPE and maxPE return the range of
    ''' the result. Each list must be non-empty and sorted by time, because the last element is read
    ''' as the series end time.
    ''' </summary>
    Public Shared Function CalEvapo_Penman(ByVal Tair As List(Of PE_DATA), ByVal wind As List(Of PE_DATA), ByVal RH As List(Of PE_DATA),
                                           ByVal Ra As List(Of PE_DATA), ByVal n_N As List(Of PE_DATA), ByVal r As List(Of PE_DATA), ByVal radOption As RAD_OPTIONS,
                                           ByVal speedUnit As String, ByVal radUnit As String, ByVal Lv As Double,
                                           ByVal unitType As GeneralDEF.UNIT_TYPE, ByVal timeUnit As String, ByRef minPE As Double, ByRef maxPE As Double) As List(Of PE_DATA)
        '***********************'
        'Penman 1948
        '   Tair:       air temperature (C)
        '   wind:       wind speed (m/s)
        '   RH:         Relative humidity (%)
        '   Ra:         Extraterrestial solar radiation
        '   radOption:  Radiation option applied
        '   n_N:        the fraction of time that the sun shines
        '   r:          Albedo (~0.20)
        '   Lv:         latent heat of evaporation
        '   unitType:   type of units (MKS, IMPERIAL) Currently, internally we use MKS
        '               however later in order to handle the global model,
        '               we might use only one internal units standard and convert
        '***********************'
        Dim e_Ts As Double
        Dim A As Double
        Dim B As Double
        Dim C As Double
        Dim D As Double
        Dim E As Double
        Dim F As Double

        Dim ao As Double      'Stefan's constant
        Dim a1 As Double      'Albedo for short wavelengths (dimensionless)
        Dim Tzero As Double

        Dim NArray As Int32

        ' e_Ts and A to F are the coefficients of a sixth-degree polynomial in air temperature for
        ' saturation vapour pressure. e_Ts is its value at 0 °C.
        e_Ts = 6.107799961
        A = 0.4436518521
        B = 0.01428945805
        C = 0.0002650648471
        D = 3.031240396E-06
        E = 2.034080948E-08
        F = 6.136820929E-11
        ao = 4.89920245344E-09
        a1 = 0.06733
        ' Tzero shifts air temperature to kelvin for the fourth-power radiation term.
        Tzero = 273.15

        Dim mint As Double
        ' In the approximation option n_N and r feed the formula, so their end times count.
        ' Otherwise RH and Ra are passed again in their slots, so only Tair, wind, RH and Ra limit
        ' the grid.
        If radOption = RAD_OPTIONS.penman_approximation Then
            mint = getminTime(Tair(Tair.Count - 1).time, wind(wind.Count - 1).time, RH(RH.Count - 1).time, Ra(Ra.Count - 1).time, n_N(n_N.Count - 1).time, r(r.Count - 1).time)
        Else
            mint = getminTime(Tair(Tair.Count - 1).time, wind(wind.Count - 1).time, RH(RH.Count - 1).time, Ra(Ra.Count - 1).time, RH(RH.Count - 1).time, Ra(Ra.Count - 1).time)
        End If


        ' The loop below runs from 1 to 999, giving 999 times from mint/1000 to 0.999*mint. Time 0
        ' and mint itself are excluded. With mint = 10 the grid is 0.01, 0.02, ..., 9.99.
        Dim numberofSamples As Int32 = 1000

        Dim initialList As New List(Of Double)
        Dim timeList As New List(Of Double)

        For NArray = 1 To numberofSamples - 1

            ' initialList holds one zero per grid time and only sizes the working lists copied
            ' from it below.
            initialList.Add(0)

            ' VB's / operator returns Double even for two integers, so this is a true fraction,
            ' not integer division.
            timeList.Add(NArray / numberofSamples * mint)

        Next

        Dim wind_List As New List(Of Double)(initialList)
        Dim Ea_List As New List(Of Double)(initialList)
        Dim n_N_List As New List(Of Double)(initialList)
        Dim slope_e_s_list As New List(Of Double)(initialList)
        Dim e_s_List As New List(Of Double)(initialList)

        Dim ReturnList As New List(Of PE_DATA)

        '''converted e_s to actual water vapour pressure
        Dim pressure As Double = 0.750061683  ' 1 kPa=7.50061683 mmHg
        ' e_a_cons scales the saturation pressure inside the wind term below.
        Dim e_a_cons As Double = 0.000750061683  ' To convert e_a from mmHg to kPa (1 kPa=7.50061683 mmHg)
        ' The metric cutoff is used as a multiplier on the slope whatever unitType is.
        Dim fc As Double = FREEZINGPOINTCUTOFF_METRIC  ' Freezing point cut-off(°C)

        Dim theList As New List(Of PE_DATA)

        ' Every grid time lies at or below mint, which is at or below each series' last time.
        ' Earlier times are clamped, so each resampled list of a sorted series has exactly 999
        ' entries and lines up with the loop index below.
        theList = LinearInterPolation(Tair, timeList)
        ' Clear and AddRange act on the caller's list object, so the caller sees the resampled
        ' data after the call.
        Tair.Clear()
        Tair.AddRange(theList)

        theList = New List(Of PE_DATA)
        theList = LinearInterPolation(wind, timeList)
        wind.Clear()
        wind.AddRange(theList)

        theList = New List(Of PE_DATA)
        theList = LinearInterPolation(RH, timeList)
        RH.Clear()
        RH.AddRange(theList)

        theList = New List(Of PE_DATA)
        theList = LinearInterPolation(Ra, timeList)
        Ra.Clear()
        Ra.AddRange(theList)

        theList = New List(Of PE_DATA)
        theList = LinearInterPolation(n_N, timeList)
        n_N.Clear()
        n_N.AddRange(theList)

        theList = New List(Of PE_DATA)
        theList = LinearInterPolation(r, timeList)
        r.Clear()
        r.AddRange(theList)

        ' Both bounds start at 0, so the reported range always includes zero. Values from 2 to 5
        ' give minPE = 0 and maxPE = 5.
        minPE = 0
        maxPE = 0
        For NArray = 0 To numberofSamples - 2

            ' At Tair = 0 only the constant term remains and e_s = 6.107799961.
            e_s_List(NArray) = e_Ts + A * Tair(NArray).value + B * (Tair(NArray).value ^ 2) + C * (Tair(NArray).value ^ 3) +
            D * (Tair(NArray).value ^ 4) + E * (Tair(NArray).value ^ 5) + F * (Tair(NArray).value ^ 6)

            ' This is the term-by-term derivative of the polynomial above, the slope of saturation
            ' pressure against temperature. At Tair = 0 it reduces to A = 0.4436518521.
            slope_e_s_list(NArray) = A + 2 * B * Tair(NArray).value + 3 * C * (Tair(NArray).value ^ 2) + 4 * D * (Tair(NArray).value ^ 3) +
            5 * E * (Tair(NArray).value ^ 4) + 6 * F * (Tair(NArray).value ^ 5)

            If radOption = RAD_OPTIONS.penman_approximation Then
                ' n_N_List is reused here to hold incoming shortwave divided by Lv. Ra is
                ' converted to MJ/m²/day, scaled by 0.95, then by 0.18 + 0.55·n/N. At n/N = 0.5
                ' that factor is 0.455.
                n_N_List(NArray) = 0.95 * GeneralDEF.UNITS.ConvertRadiationToMJm2day(radUnit, Ra(NArray).value) * (0.18 + 0.55 * n_N(NArray).value) / Lv
                ' Net radiation over Lv: absorbed shortwave (1 − albedo) minus a longwave loss.
                ' The loss uses ao times absolute temperature to the fourth power, a factor from
                ' actual vapour pressure (pressure · e_s · RH/100), and a cloud factor 0.1 +
                ' 0.9·n/N.
                Ea_List(NArray) = ((1 - r(NArray).value) * n_N_List(NArray)) - ((ao / Lv) * (Tzero + Tair(NArray).value) ^ 4) * (0.56 - 0.092 * (pressure * e_s_List(NArray) * (RH(NArray).value / 100)) ^ 0.5) * (0.1 + 0.9 * n_N(NArray).value)
            Else

                ' In this option Ra is taken as the radiation term directly and divided by Lv.
                ' radUnit is applied only in the approximation branch.
                Ea_List(NArray) = Ra(NArray).value / Lv

            End If

            ' Wind is converted to km/h first. At 10 km/h the wind factor is 0.35 · (1 + 1.46) ≈
            ' 0.861, and it scales the saturation deficit e_s · (1 − RH/100).
            wind_List(NArray) = 0.35 * (1 + 0.146 * GeneralDEF.UNITS.ConvertVelocityToKmhr(speedUnit, wind(NArray).value)) *
            (e_s_List(NArray) * e_a_cons) * (1 - (RH(NArray).value / 100))

            Dim t_PE_DATA As New PE_DATA
            ' Weighted mean of the radiation term and the wind term, with weights fc·slope and a1.
            ' At Tair = 0, fc·slope = 0.1 · 0.4437 ≈ 0.0444, so the radiation term gets about 0.40
            ' and the wind term about 0.60.
            t_PE_DATA.value = (fc * slope_e_s_list(NArray) * Ea_List(NArray) + a1 * wind_List(NArray)) / (fc * slope_e_s_list(NArray) + a1)

            If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                ' Only imperial output is converted, from velocity unit index 1 to index 2 at the
                ' same time unit. Metric results stay as computed.
                t_PE_DATA.value = GeneralDEF.UNITS.ConvertUnitsWithTime(SYMENIA_SOFTWARE.SVFLUX, "velocity", 1, 2, timeUnit, timeUnit, t_PE_DATA.value, "", "")
            End If

            ' The point takes its time from the grid, not from the interpolated inputs, so output
            ' times always match timeList.
            t_PE_DATA.time = timeList(NArray)
            If t_PE_DATA.value < minPE Then
                minPE = t_PE_DATA.value
            End If
            If t_PE_DATA.value > maxPE Then
                maxPE = t_PE_DATA.value
            End If
            ReturnList.Add(t_PE_DATA)

        Next

        Return ReturnList

    End Function

#Region "climate variables"

#End Region

#Region "N_Factor"


#End Region

#Region "climate variables"

    ''' <summary>
    ''' Entries are added in display order. FEMWATER adds SIMPLE and SMOOTH, and with a "day" time
    ''' unit also SIN and SMOOTH_COS. A developer-licensed GP model gets SMOOTH and, with "day", the
    ''' same two periodic methods. The FEMWATER and GP branches exclude each other, so no method is
    ''' added twice.
    ''' </summary>
    Public Shared Function GetTemperatureOptions(theModel As SYMENIA.Model.LanroRenModel) As SYMENIAUtilities.SVOptions(Of INTERPOLATION_METHOD)

        Dim aListofINTERPOLATION_METHODS As New SYMENIAUtilities.SVOptions(Of INTERPOLATION_METHOD)
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.CONSTANT, "TR_Constant")
        If theModel.SelectedSolver = SOLVER.FEMWATER Then aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SIMPLE, "TR_Expression")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.LINEAR, "DataLinear", True)
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.STEP_FUNCTION, "DataStepFunction")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.AVERAGE, "DataAverageStepFunction")
        If theModel.SelectedSolver = SOLVER.FEMWATER Then aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SMOOTH, "DataSmoothFunction")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SPLINE, "DataSplineFunction")
        ' The time unit is compared as the exact string "day". Any other spelling or unit leaves
        ' out the periodic methods.
        If theModel.svFEModelDataSource.GlobalModelSettings.UnitS.time = "day" Then
            If theModel.SelectedSolver = SOLVER.FEMWATER Then
                aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SIN_FUNCTION, "DataSinFunction")
            End If
            If theModel.SelectedSolver = SOLVER.FEMWATER Then
                aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SMOOTH_COS_FUNCTION, "Data - Smooth Cos Function")
            End If
        End If

        If LicenseManager.IsDeveloperAuthorized() Then
            If theModel.SelectedSolver = SOLVER.GP Then
                aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SMOOTH, "DataSmoothFunction")
                If theModel.svFEModelDataSource.GlobalModelSettings.UnitS.time = "day" Then
                    aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SIN_FUNCTION, "DataSinFunction")
                    aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SMOOTH_COS_FUNCTION, "Data - Smooth Cos Function")
                End If
            End If
        End If
        Return aListofINTERPOLATION_METHODS
    End Function


    ''' <summary>
    ''' The four Wilson and equals-PE methods are always offered. Tran_And_Monteith appears only for
    ''' a developer-licensed GP model.
    ''' </summary>
    Public Shared Function GetActualEvaporationOptions(theModel As SYMENIA.Model.LanroRenModel) As SYMENIAUtilities.SVOptions(Of ACTUAL_EVAP_METHOD)

        Dim aListofALTEVAPMETHODS As New SYMENIAUtilities.SVOptions(Of ACTUAL_EVAP_METHOD)
        aListofALTEVAPMETHODS.Add(Climate.ACTUAL_EVAP_METHOD.EqualsPE, "TR_EqualsPotentialEvaporation")
        aListofALTEVAPMETHODS.Add(Climate.ACTUAL_EVAP_METHOD.Wilson_Penman, "TR_ModifiedWilsonPenman1994")
        aListofALTEVAPMETHODS.Add(Climate.ACTUAL_EVAP_METHOD.Wilson_Limiting_Equation, "TR_ModifiedWilsonLimitingEquation1997")
        aListofALTEVAPMETHODS.Add(Climate.ACTUAL_EVAP_METHOD.Wilson_Empirical_Equation, "TR_ModifiedWilsonEmpiricalEquation1997")

        If LicenseManager.IsDeveloperAuthorized() Then
            If theModel.SelectedSolver = SOLVER.GP Then
                aListofALTEVAPMETHODS.Add(Climate.ACTUAL_EVAP_METHOD.Tran_And_Monteith, "TR_TranMontieth2013")
            End If
        End If
        Return aListofALTEVAPMETHODS

    End Function

    ''' <summary>
    ''' N-factor data only allows a constant, a linear series, or an expression under FEMWATER.
    ''' </summary>
    Public Shared Function GetNFactorOptions(theModel As SYMENIA.Model.LanroRenModel) As SYMENIAUtilities.SVOptions(Of INTERPOLATION_METHOD)

        Dim aListofINTERPOLATION_METHODS As New SYMENIAUtilities.SVOptions(Of INTERPOLATION_METHOD)
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.CONSTANT, "TR_Constant")
        If theModel.SelectedSolver = SOLVER.FEMWATER Then aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SIMPLE, "TR_Expression")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.LINEAR, "DataLinear")
        Return aListofINTERPOLATION_METHODS
    End Function
    ''' <summary>
    ''' Same pattern as temperature without SMOOTH and SMOOTH_COS. The sine method is offered only
    ''' for FEMWATER models with a "day" time unit.
    ''' </summary>
    Public Shared Function GetNetRadiationOptions(theModel As SYMENIA.Model.LanroRenModel) As SYMENIAUtilities.SVOptions(Of INTERPOLATION_METHOD)

        Dim aListofINTERPOLATION_METHODS As New SYMENIAUtilities.SVOptions(Of INTERPOLATION_METHOD)
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.CONSTANT, "TR_Constant")
        If theModel.SelectedSolver = SOLVER.FEMWATER Then aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SIMPLE, "TR_Expression")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.LINEAR, "DataLinear")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.STEP_FUNCTION, "DataStepFunction")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.AVERAGE, "DataAverageStepFunction")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SPLINE, "DataSplineFunction")
        If theModel.svFEModelDataSource.GlobalModelSettings.UnitS.time = "day" Then
            If theModel.SelectedSolver = SOLVER.FEMWATER Then
                aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SIN_FUNCTION, "DataSinFunction")
            End If
        End If

        If LicenseManager.IsDeveloperAuthorized() Then
            If theModel.SelectedSolver = SOLVER.GP Then
                If theModel.svFEModelDataSource.GlobalModelSettings.UnitS.time = "day" Then
                    If theModel.SelectedSolver = SOLVER.FEMWATER Then
                        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SIN_FUNCTION, "DataSinFunction")
                    End If
                End If
            End If
        End If

        Return aListofINTERPOLATION_METHODS
    End Function

    ''' <summary>
    ''' With a "day" time unit, FEMWATER adds SMOOTH_COS and SIN, and a developer-licensed GP model
    ''' adds SIN and SMOOTH_COS. Both paths give the same two methods in different order.
    ''' </summary>
    Public Shared Function GetRelativeHumidityOptions(theModel As SYMENIA.Model.LanroRenModel) As SYMENIAUtilities.SVOptions(Of INTERPOLATION_METHOD)

        Dim aListofINTERPOLATION_METHODS As New SYMENIAUtilities.SVOptions(Of INTERPOLATION_METHOD)
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.CONSTANT, "TR_Constant")
        If theModel.SelectedSolver = SOLVER.FEMWATER Then aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SIMPLE, "TR_Expression")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.LINEAR, "DataLinear")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.STEP_FUNCTION, "DataStepFunction")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.AVERAGE, "DataAverageStepFunction")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SPLINE, "DataSplineFunction")
        If theModel.svFEModelDataSource.GlobalModelSettings.UnitS.time = "day" Then
            If theModel.SelectedSolver = SOLVER.FEMWATER Then
                aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SMOOTH_COS_FUNCTION, "DataSmoothCosFunction")
            End If
            If theModel.SelectedSolver = SOLVER.FEMWATER Then
                aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SIN_FUNCTION, "DataSinFunction")
            End If
        End If

        If LicenseManager.IsDeveloperAuthorized() Then
            If theModel.SelectedSolver = SOLVER.GP Then
                If theModel.svFEModelDataSource.GlobalModelSettings.UnitS.time = "day" Then
                    aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SIN_FUNCTION, "DataSinFunction")
                    aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SMOOTH_COS_FUNCTION, "DataSmoothCosFunction")
                End If
            End If
        End If

        Return aListofINTERPOLATION_METHODS
    End Function
    ''' <summary>
    ''' Wind options do not depend on the time unit or the license. Only SIMPLE depends on the
    ''' FEMWATER solver.
    ''' </summary>
    Public Shared Function GetWindOptions(theModel As SYMENIA.Model.LanroRenModel) As SYMENIAUtilities.SVOptions(Of INTERPOLATION_METHOD)

        Dim aListofINTERPOLATION_METHODS As New SYMENIAUtilities.SVOptions(Of INTERPOLATION_METHOD)
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.CONSTANT, "TR_Constant")
        If theModel.SelectedSolver = SOLVER.FEMWATER Then aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SIMPLE, "TR_Expression")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.LINEAR, "DataLinear")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.STEP_FUNCTION, "DataStepFunction")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.AVERAGE, "DataAverageStepFunction")
        aListofINTERPOLATION_METHODS.Add(Climate.INTERPOLATION_METHOD.SPLINE, "DataSplineFunction")
        Return aListofINTERPOLATION_METHODS

    End Function
#End Region


    ''' <summary>
    ''' Air temperature is always offered. The Wilson approximation needs SVFlux without SVHeat and
    ''' a CBC that includes evaporation. SVHeat adds the N-factor and energy-balance types, and the
    ''' N-factor carries the extra True flag only when SVFlux is absent. Thermosyphon and convection
    ''' need SVHeat software running the FEMWATER solver.
    ''' </summary>
    Public Shared Function GetSurfaceTemperatureOptions(ByVal aCBC As CBC, ByVal svDataSource As SYMENIAFrontEndModelSource) As SYMENIAUtilities.SVOptions(Of CBC_DATA_TYPE)

        'Surface Temp methods 
        'Air & Energy Balance
        'Wilson Approximation
        'Thermosyphon
        Dim ListofSurfaceTempDataType As New SYMENIAUtilities.SVOptions(Of CBC_DATA_TYPE)

        ListofSurfaceTempDataType.Add(CBC_DATA_TYPE.AIR_TEMPERATURE, "AirTemperature")
        If svDataSource.HasSVFlux AndAlso Not svDataSource.HasSVHeat AndAlso aCBC.IncludeEvap Then ListofSurfaceTempDataType.Add(CBC_DATA_TYPE.WILSON_APPROXIMATION, "WilsonApproximation", True)
        If svDataSource.HasSVHeat Then
            If Not svDataSource.HasSVFlux Then
                ListofSurfaceTempDataType.Add(CBC_DATA_TYPE.CLIMATE_TEMPERATURE, "EmpiricalN-Factor", True)
            Else
                ListofSurfaceTempDataType.Add(CBC_DATA_TYPE.CLIMATE_TEMPERATURE, "EmpiricalN-Factor")
            End If

            ListofSurfaceTempDataType.Add(CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE, "EnergyBalance")
        End If
        If GlobalSettings.SoftwareID = SYMENIA_SOFTWARE.SVHEAT AndAlso svDataSource.CurrentSolver = SOLVER.FEMWATER Then
            ListofSurfaceTempDataType.Add(CBC_DATA_TYPE.THERMOSYPHON, "Thermosyphon")
            ListofSurfaceTempDataType.Add(CBC_DATA_TYPE.CONVECTION, "Convection")
        End If
        Return ListofSurfaceTempDataType

    End Function


    ''' <summary>
    ''' Keeps a CBC when its SVFlux count (taken only if it includes evaporation) plus its SVHeat
    ''' count is positive. countSVHeatError needs no reset: it is reassigned on every pass when
    ''' HasSVHeat is set and otherwise keeps its initial 0. With neither module present the list is
    ''' empty.
    ''' </summary>
    Public Shared Function GetAppliedCBCListWithSVFluxEvapORSVHeat(ByVal svDataSource As SYMENIAFrontEndModelSource) As IList(Of CBC)
        Dim result As New List(Of CBC)
        Dim countSVFluxEvap As Int32
        Dim countSVHeatError As Int32
        If svDataSource.HasSVFlux OrElse svDataSource.HasSVHeat Then
            For iCBC As Int32 = 0 To svDataSource.GlobalModelSettings.CBCList.Count - 1
                Dim aCBC As CBC = svDataSource.GlobalModelSettings.CBCList.Item(iCBC)
                countSVFluxEvap = 0
                If svDataSource.HasSVFlux AndAlso aCBC.IncludeEvap Then
                    countSVFluxEvap = Get_SingleAppliedCBCcount(SYMENIA_SOFTWARE.SVFLUX, svDataSource, aCBC.CBCIndex, False, Nothing)
                End If
                If svDataSource.HasSVHeat Then
                    countSVHeatError = Get_SingleAppliedCBCcount(SYMENIA_SOFTWARE.SVHEAT, svDataSource, aCBC.CBCIndex, False, Nothing)
                End If
                If countSVFluxEvap + countSVHeatError > 0 Then
                    result.Add(aCBC)
                End If
            Next
        End If
        Return result

    End Function

    ''' <summary>
    ''' Same rule as GetAppliedCBCListWithSVFluxEvapORSVHeat, except that the SVFlux count is taken
    ''' when the CBC includes evaporation or precipitation.
    ''' </summary>
    Public Shared Function GetAppliedCBCListIncludeEvapOrPrec(ByVal svDataSource As SYMENIAFrontEndModelSource) As IList(Of CBC)
        Dim result As New List(Of CBC)
        Dim countSVFlux As Int32
        Dim countSVHeatError As Int32
        If svDataSource.HasSVFlux OrElse svDataSource.HasSVHeat Then
            For iCBC As Int32 = 0 To svDataSource.GlobalModelSettings.CBCList.Count - 1
                Dim aCBC As CBC = svDataSource.GlobalModelSettings.CBCList.Item(iCBC)
                countSVFlux = 0
                If svDataSource.HasSVFlux Then
                    If aCBC.IncludeEvap OrElse aCBC.IncludePrec Then
                        countSVFlux = Get_SingleAppliedCBCcount(SYMENIA_SOFTWARE.SVFLUX, svDataSource, aCBC.CBCIndex, False, Nothing)
                    End If
                End If

                If svDataSource.HasSVHeat Then
                    countSVHeatError = Get_SingleAppliedCBCcount(SYMENIA_SOFTWARE.SVHEAT, svDataSource, aCBC.CBCIndex, False, Nothing)
                End If
                If countSVFlux + countSVHeatError > 0 Then
                    result.Add(aCBC)
                End If
            Next
        End If
        Return result
    End Function
    ''' <summary>
    ''' Applies the same selection rule as GetAppliedCBCListWithSVFluxEvapORSVHeat: an SVFlux count
    ''' for evaporating CBCs plus an SVHeat count.
    ''' </summary>
    Public Shared Function GetAppliedCBCListIncludeEvaporation(ByVal svDataSource As SYMENIAFrontEndModelSource) As IList(Of CBC)
        Dim result As New List(Of CBC)
        Dim countSVFluxEvap As Int32
        Dim countSVHeatError As Int32
        If svDataSource.HasSVFlux OrElse svDataSource.HasSVHeat Then
            For iCBC As Int32 = 0 To svDataSource.GlobalModelSettings.CBCList.Count - 1
                Dim aCBC As CBC = svDataSource.GlobalModelSettings.CBCList.Item(iCBC)
                countSVFluxEvap = 0
                If svDataSource.HasSVFlux AndAlso aCBC.IncludeEvap Then
                    countSVFluxEvap = Get_SingleAppliedCBCcount(SYMENIA_SOFTWARE.SVFLUX, svDataSource, aCBC.CBCIndex, False, Nothing)
                End If
                If svDataSource.HasSVHeat Then
                    countSVHeatError = Get_SingleAppliedCBCcount(SYMENIA_SOFTWARE.SVHEAT, svDataSource, aCBC.CBCIndex, False, Nothing)
                End If
                If countSVFluxEvap + countSVHeatError > 0 Then
                    result.Add(aCBC)
                End If
            Next
        End If
        Return result

    End Function
    Public Shared Function GetAppliedCBCListIncludedPricipitation(ByVal svDataSource As SYMENIAFrontEndModelSource) As IList(Of CBC)
        Dim result As New List(Of CBC)
        Dim countSVFluxPrec As Int32
        ' A GP model always continues. Any other solver continues only for a transient problem, so
        ' a steady non-GP model gets an empty list.
        If svDataSource.CurrentSolver <> SOLVER.GP AndAlso Not svDataSource.TransientProblem Then
            Return result
        ElseIf svDataSource.HasSVFlux OrElse svDataSource.HasSVHeat Then
            For Each aCBC As CBC In svDataSource.GlobalModelSettings.CBCList
                ' Only the SVFlux count decides here. A model with SVHeat alone passes the outer
                ' test but adds nothing, because the count stays 0.
                countSVFluxPrec = 0
                If svDataSource.HasSVFlux AndAlso aCBC.IncludePrec Then
                    countSVFluxPrec = Get_SingleAppliedCBCcount(SYMENIA_SOFTWARE.SVFLUX, svDataSource, aCBC.CBCIndex, False, Nothing)
                End If
                If countSVFluxPrec > 0 Then
                    result.Add(aCBC)
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Checks each applied CBC that needs air temperature: it includes evaporation, uses energy
    ''' balance or Wilson approximation, or has snow cover applied. Each one with complete air
    ''' temperature becomes the dominant CBC, so the last such one wins. The first one without it
    ''' shows an error and returns False, keeping any dominant CBC already set. If none qualify,
    ''' theCBC is left unchanged and the result is True.
    ''' </summary>
    Public Shared Function GetAppliedCBCForGlobalAirTemperature(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal defaultMsgTitle As String, ByVal currentSection As String, ByRef theCBC As CBC) As Boolean
        Dim listofCBC As IList(Of CBC) = GetAppliedCBCListWithSVFluxEvapORSVHeat(svDataSource)
        '1 Air and Energy Balance

        '2 Wilson Approximation

        '3 Thermosyphon

        For Each aCBC In listofCBC
            If aCBC.IncludeEvap OrElse aCBC.CBCType = CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE OrElse aCBC.CBCType = CBC_DATA_TYPE.WILSON_APPROXIMATION OrElse aCBC.SnowCover.IsApplied Then
                If aCBC.CheckAllAirTemperature() Then

                    svDataSource.GlobalModelSettings.CBCDominant = aCBC.CBCIndex
                    theCBC = aCBC

                Else
                    ' The error names the failing dataset so the user can find which CBC lacks
                    ' air-temperature data.
                    Dim msg As String = Language.Translate("TR_PleaseSpecifyAirTemperatureData", Nothing, Nothing, Nothing, Nothing, Nothing) & Environment.NewLine & Environment.NewLine & "Dataset: " & aCBC.CBCName
                    MessageBox.Show(msg, defaultMsgTitle & " - " & currentSection, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
            End If

        Next
        Return True
    End Function

    ''' <summary>
    ''' Without SVHeat, collects the indices of applied, evaporating CBCs whose actual evaporation
    ''' method is Wilson_Penman. With SVHeat present the list stays empty.
    ''' </summary>
    Public Shared Function GetBCIndexForSurfaceTempWithWilsonApprox(ByVal svDataSource As SYMENIAFrontEndModelSource) As IList(Of Int32)

        'CBC_Data_Type.WILSON_APPROXIMATION

        Dim listofCBC As IList(Of CBC) = GetAppliedCBCListWithSVFluxEvapORSVHeat(svDataSource)
        Dim countSVFluxEvap As Int32

        Dim bcList As New List(Of Int32)
        If Not svDataSource.HasSVHeat Then
            For Each aCBC In listofCBC
                countSVFluxEvap = Get_SingleAppliedCBCcount(SYMENIA_SOFTWARE.SVFLUX, svDataSource, aCBC.CBCIndex, False, Nothing)
                If countSVFluxEvap > 0 AndAlso aCBC.IncludeEvap AndAlso aCBC.CurrentActualEvapMethod = ACTUAL_EVAP_METHOD.Wilson_Penman Then
                    ' The Contains check keeps each index once even if two CBCs share an index.
                    If Not bcList.Contains(aCBC.CBCIndex) Then
                        bcList.Add(aCBC.CBCIndex)
                    End If
                End If
            Next
        End If
        Return bcList
    End Function
    ''' <summary>
    ''' With SVFlux present, collects the indices of applied, evaporating CBCs whose potential
    ''' evaporation method is Penman. Each index appears once.
    ''' </summary>
    Public Shared Function GetCBCIndexForPE_Penman1948(ByVal svDataSource As SYMENIAFrontEndModelSource) As IList(Of Int32)
        Dim listofCBC As IList(Of CBC) = GetAppliedCBCListWithSVFluxEvapORSVHeat(svDataSource)
        Dim countSVFluxEvap As Int32

        Dim bcList As New List(Of Int32)
        If svDataSource.HasSVFlux Then
            For Each aCBC In listofCBC
                countSVFluxEvap = Get_SingleAppliedCBCcount(SYMENIA_SOFTWARE.SVFLUX, svDataSource, aCBC.CBCIndex, False, Nothing)
                If countSVFluxEvap > 0 AndAlso aCBC.IncludeEvap AndAlso aCBC.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Penman Then
                    If Not bcList.Contains(aCBC.CBCIndex) Then
                        bcList.Add(aCBC.CBCIndex)
                    End If
                End If
            Next
        End If
        Return bcList
    End Function

    ''' <summary>
    ''' Same selection as GetCBCIndexForPE_Penman1948 but for the Thornthwaite potential evaporation
    ''' method.
    ''' </summary>
    Public Shared Function GetCBCIndexForPE_Thornthwaite(ByVal svDataSource As SYMENIAFrontEndModelSource) As IList(Of Int32)
        Dim listofCBC As IList(Of CBC) = GetAppliedCBCListWithSVFluxEvapORSVHeat(svDataSource)
        Dim countSVFluxEvap As Int32

        Dim bcList As New List(Of Int32)
        If svDataSource.HasSVFlux Then
            For Each aCBC In listofCBC
                countSVFluxEvap = Get_SingleAppliedCBCcount(SYMENIA_SOFTWARE.SVFLUX, svDataSource, aCBC.CBCIndex, False, Nothing)
                If countSVFluxEvap > 0 AndAlso aCBC.IncludeEvap AndAlso aCBC.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Thornthwaite Then
                    If Not bcList.Contains(aCBC.CBCIndex) Then
                        bcList.Add(aCBC.CBCIndex)
                    End If
                End If
            Next
        End If
        Return bcList
    End Function


End Class

End Namespace
