Imports System.IO
Imports System.Xml.Serialization
Imports Xunit
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.ClimateBC
Imports SYMENIA.SVSFEModels.ClimateBC.Snow

''' <summary>
''' xUnit tests that drive the climate boundary-condition code through its public calls: evaporation
''' formulas, repeated and interpolated climate series, snow cover and melt, table file writing and
''' reading, unit conversion and validation, each checked against values worked out by hand.
''' </summary>
Public Class ClimateTests

    ' (time, value) pairs as a climate series
    Private Shared Function Series(ParamArray tv() As Double) As List(Of Climate.PE_DATA)
        ' Reads the arguments as flat time/value pairs, so Series(0, 10, 10, 20) gives the points
        ' (0, 10) and (10, 20); an odd count makes the last tv(i + 1) run past the array and
        ' throw.
        Dim s As New List(Of Climate.PE_DATA)
        For i As Integer = 0 To tv.Length - 1 Step 2
            s.Add(New Climate.PE_DATA With {.time = tv(i), .value = tv(i + 1)})
        Next
        Return s
    End Function

    <Fact>
    Public Sub PenmanPotentialEvaporationOfAClimateSeries()
        Dim minPE, maxPE As Double
        ' Lv per unit volume of water (MJ/m³), so PE comes out in m/day
        Dim pe = Climate.CalEvapo_Penman(Series(0, 10, 10, 20), Series(0, 2, 10, 2), Series(0, 60, 10, 60), Series(0, 30, 10, 30),
                                         Series(0, 0.5, 10, 0.5), Series(0, 0.2, 10, 0.2), Climate.RAD_OPTIONS.penman_approximation,
                                         "m/s", "MJ/m^2/day", 2450, GeneralDEF.UNIT_TYPE.METRIC, "day", minPE, maxPE)
        Assert.Equal(999, pe.Count)
        Assert.Equal(5.0, pe(499).time, 12) ' air temperature 15 °C there
        ' Penman (1948): (Δ·Rn + γ·Ea)/(Δ + γ), e_s(T) in mb from Lowe's polynomial, Δ its slope in kPa/°C
        Dim es As Func(Of Double, Double) = Function(t) 6.107799961 + t * (0.4436518521 + t * (0.01428945805 + t * (0.0002650648471 + t * (0.000003031240396 + t * (0.00000002034080948 + t * 6.136820929E-11)))))
        ' Δ is a central difference 0.001 °C each side of 15 °C; the 0.1 turns the mb slope into
        ' kPa so that it matches γ.
        Dim delta As Double = 0.1 * (es(15.001) - es(14.999)) / 0.002, gamma As Double = 0.06733
        ' Dividing by 2450, the Lv argument given to the call, turns the 30 MJ/m² radiation input
        ' into an evaporation-equivalent depth; 0.5 is the constant value of the fifth input
        ' series.
        Dim rs As Double = 0.95 * 30 * (0.18 + 0.55 * 0.5) / 2450
        ' The long-wave loss is σT⁴ at 288.15 K (15 °C), reduced by the actual vapour pressure
        ' es(15)·0.6 (60% humidity) converted from mb to mmHg and by the factor 0.1 + 0.9·0.5.
        Dim rn As Double = 0.8 * rs - 0.00000000489920245344 / 2450 * 288.15 ^ 4 * (0.56 - 0.092 * Math.Sqrt(0.750061683 * es(15) * 0.6)) * (0.1 + 0.9 * 0.5)
        ' The wind term uses 7.2, the 2 m/s wind in km/h, and the deficit es(15)·(1 − 0.6);
        ' 0.000750061683 converts mb to mmHg and then mm to m, matching the m/day result.
        Dim ea As Double = 0.35 * (1 + 0.146 * 7.2) * es(15) * 0.000750061683 * 0.4
        Assert.Equal((delta * rn + gamma * ea) / (delta + gamma), pe(499).value, 9)
        Assert.True(pe.All(Function(p) p.value >= minPE AndAlso p.value <= maxPE))
        Assert.Equal(pe.Max(Function(p) p.value), maxPE)
    End Sub

    <Fact>
    Public Sub ActualEvaporationDataOfAnOldModelIsReadAsThePotentialSeries()
        ' an old climate data set held measured actual evaporation; it now loads as PE data with AE = PE
        Dim xml As String = "<CBC><EBCType>Actual_Data</EBCType><EBC_Actual_Data_List>" &
            "<EBC_Actual_Data><Time>0</Time><AE>0.002</AE></EBC_Actual_Data>" &
            "<EBC_Actual_Data><Time>5</Time><AE>0.004</AE></EBC_Actual_Data></EBC_Actual_Data_List></CBC>"
        ' The XML is deserialized directly, so the element names must match the serialized names
        ' of the CBC properties.
        Dim cbc = DirectCast(New XmlSerializer(GetType(Climate.CBC)).Deserialize(New StringReader(xml)), Climate.CBC)
        Assert.Equal(Climate.ACTUAL_EVAP_METHOD.EqualsPE, cbc.CurrentActualEvapMethod)
        Assert.Equal(Climate.POTENTIAL_EVAP_METHOD.Potential_Data, cbc.CurrentPotentialEvapMethod)
        Dim t As New ArrayList, v As New ArrayList
        ' The legacy AE values come back as potential evaporation; they are compared as Single
        ' because that is how the list holds them.
        Assert.True(cbc.ReadPotentialEvapData(t, v))
        Assert.Equal({0.0, 5.0}, t.Cast(Of Double)())
        Assert.Equal({0.002F, 0.004F}, v.Cast(Of Single)())
    End Sub

    <Fact>
    Public Sub SnowCoverTakesThePrecipitationThatFallsAsSnow()
        ' air temperature -4 → 4 °C over 4 days; rain from 2 °C up, snow at or below 0 °C, mixed between
        Dim cbc As New Climate.CBC With {.FBCType = Climate.INTERPOLATION_METHOD.LINEAR, .CTType = Climate.INTERPOLATION_METHOD.LINEAR}
        cbc.FBCDataList = New ArrayList From {New Climate.FBC_DATA With {.time = 0, .flux = 1}, New Climate.FBC_DATA With {.time = 1, .flux = 2},
                                              New Climate.FBC_DATA With {.time = 2.5, .flux = 4}, New Climate.FBC_DATA With {.time = 3, .flux = 8}}
        cbc.CTDataList = New ArrayList From {New Climate.CT_DATA With {.Time = 0, .Temperature = -4}, New Climate.CT_DATA With {.Time = 4, .Temperature = 4}}
        ' Rain starts at 2 °C and pure snow ends at 0 °C, so the record at 3 days (2 °C) counts
        ' entirely as rain and adds nothing to the snow.
        cbc.SnowCover.MinRainTemperature = 2
        cbc.SnowCover.MaxSnowTemperature = 0
        Dim snow = cbc.SnowCover.SnowPrecipitationProperties
        snow.CurrentMethod = SNOW_PRECIPITATION_METHOD.Precipitation_Air_Temperature_Based
        ' at 2.5 days the air is at 1 °C: thermal quality 0.5 + 0.5·(1 − 2)/(0 − 2) = 0.75
        Assert.Equal(1 + 2 + 0.75 * 4 + 0, snow.GetTotalSWE(cbc), 6)
        Dim t As New List(Of Double), swe As New List(Of Double)
        snow.ToDataList(t, swe, False)
        Assert.Equal({0.0, 1.0, 2.5, 3.0}, t)
        Assert.Equal({1.0, 2.0, 3.0, 0.0}, swe)
    End Sub

    <Fact>
    Public Sub ExplicitSnowDepthRampsUpAroundTheWinterStart()
        ' The test checks how a constant snow depth ramps up over a 7-day transition centred on
        ' the winter start date, across a 40-day model run.
        Dim fe As New SYMENIAFrontEndModelSource()
        fe.GlobalModelSettings.ModelSettings.StartTime = 0
        fe.GlobalModelSettings.ModelSettings.EndTime = 40
        Dim cover As New HWangSnowCover With {.CurrentMethod = HWANG_SNOW_COVER_METHOD.Constant, .SnowDepthConstant = 0.5,
            .ModelStartDate = New Date(2025, 10, 1), .WinterStart = New Date(2025, 11, 3), .SpringStart = New Date(2025, 4, 1)}
        Dim day As New List(Of Double), depth As New List(Of Double)
        Assert.True(cover.ToTimeDataList(fe, day, depth))
        ' A 40-day run gives 42 entries, so index d is model day d for the checks below.
        Assert.Equal(42, day.Count)
        ' 3 November is model day 33; the 7-day transition runs from day 29.5 to 36.5
        Assert.Equal(0.0, depth(29))
        For d As Integer = 30 To 36
            ' The depth rises linearly by 0.5/7 per day from 29.5; day 30 gives about 0.036 and
            ' day 36 gives 0.5·6.5/7 ≈ 0.464.
            Assert.Equal(0.5 / 7 * (d - 29.5), depth(d), 6)
        Next
        ' From day 37 the full constant depth holds; the spring date lies outside the 40 days, so
        ' no ramp down appears.
        Assert.Equal(0.5, depth(37))
    End Sub

    <Fact>
    Public Sub DegreeDayMeltFactorFollowsTheYearlySine()
        Dim fe As New SYMENIAFrontEndModelSource()
        fe.GlobalModelSettings.ModelSettings.EndTime = 365
        Dim melt As New DegreeDaySnowMelting With {.MinMeltFactorInYear = 0.001F, .MaxMeltFactorInYear = 0.003F}
        Dim day As New List(Of Double), factor As New List(Of Double)
        melt.ToMeltFactorDataList(fe, day, factor)
        Assert.Equal(366, day.Count)
        ' lowest on 21 January, highest half a year later
        For d As Integer = 0 To 365
            ' At d = 21 the cosine is 1 and gives the minimum 0.001; at d = 21 + 182.5 it is −1
            ' and gives 0.003.
            Assert.Equal(0.002 - 0.001 * Math.Cos(2 * Math.PI * (d - 21) / 365), factor(d), 6)
        Next
        Assert.Equal(21, factor.IndexOf(factor.Min()))
    End Sub

    <Fact>
    Public Sub RepeatedNFactorSeriesFillsTheModelTime()
        ' The test checks that a repeated n-factor series with a period of 20 continues until it
        ' passes the model end time.
        Dim cbc As New Climate.CBC With {.NFactorType = Climate.INTERPOLATION_METHOD.LINEAR, .RepeatNFactorData = True}
        cbc.NFACTORDataList = New ArrayList From {New Climate.NFACTOR_DATA With {.Time = 0, .nfactor = 0.5F}, New Climate.NFACTOR_DATA With {.Time = 10, .nfactor = 1.0F},
                                                  New Climate.NFACTOR_DATA With {.Time = 20, .nfactor = 0.5F}}
        Dim settings As New SVSFEModelSettings()
        settings.ModelSettings.EndTime = 45
        cbc.ModelSettings = settings
        Dim t As New ArrayList, n As New ArrayList
        Assert.True(cbc.GetNFactorArrayList(t, n))
        ' The last record, at 20, starts the next cycle, so 30 takes the value of 10 and 40 takes
        ' the value of 0; the series stops at 50, the first cycle time past the end at 45.
        Assert.Equal({0.0, 10, 20, 30, 40, 50}, t.Cast(Of Double)())
        Assert.Equal({0.5F, 1, 0.5F, 1, 0.5F, 1}, n.Cast(Of Single)())
    End Sub

    <Fact>
    Public Sub RepeatedPotentialEvaporationSeriesRunsOnWithoutGoingBackInTime()
        ' The same repetition applies to potential evaporation, using its own repeat flag and no
        ' interpolation type.
        Dim cbc As New Climate.CBC With {.RepeatEBCPotentialData = True}
        cbc.EBCPotentialDataList = New ArrayList From {New Climate.EBC_Potential_DATA With {.Time = 0, .PE = 2}, New Climate.EBC_Potential_DATA With {.Time = 10, .PE = 4},
                                                       New Climate.EBC_Potential_DATA With {.Time = 20, .PE = 2}}
        Dim settings As New SVSFEModelSettings()
        settings.ModelSettings.EndTime = 45
        cbc.ModelSettings = settings
        Dim t As New ArrayList, pe As New ArrayList
        Assert.True(cbc.GetPEArrayLists(t, pe))
        ' the series used to drop back to (0, 0) after its first cycle
        Assert.Equal({0.0, 10, 20, 30, 40, 50}, t.Cast(Of Double)())
        Assert.Equal({2.0F, 4, 2, 4, 2, 4}, pe.Cast(Of Single)())
    End Sub

    <Fact>
    Public Sub NetRadiationSeriesRepeatsWithRepeatAllClimateData()
        ' Only the global repeat flag is set here, which shows that it alone makes the net
        ' radiation series repeat.
        Dim cbc As New Climate.CBC With {.RepeatAllClimateData = True}
        cbc.QNDataList = New ArrayList From {New Climate.QN_DATA With {.Time = 0, .Radiation = 2}, New Climate.QN_DATA With {.Time = 10, .Radiation = 4},
                                             New Climate.QN_DATA With {.Time = 20, .Radiation = 2}}
        Dim settings As New SVSFEModelSettings()
        settings.ModelSettings.EndTime = 45
        cbc.ModelSettings = settings
        Dim t As New ArrayList, qn As New ArrayList
        Assert.True(cbc.GetQNArrayList(t, qn))
        Assert.Equal({0.0, 10, 20, 30, 40, 50}, t.Cast(Of Double)())
        Assert.Equal({2.0F, 4, 2, 4, 2, 4}, qn.Cast(Of Single)())
    End Sub

    <Fact>
    Public Sub WindMinMaxSineCurveRunsAlongTheRecordTimes()
        ' The test checks that sine daily curves built from min/max wind records follow the time
        ' of each record.
        Dim cbc As New Climate.CBC With {.WindType = Climate.INTERPOLATION_METHOD.SIN_FUNCTION}
        cbc.WindMinMaxDataList = New ArrayList
        For Each time As Double In {100.0, 101.0, 102.0}
            cbc.WindMinMaxDataList.Add(New Climate.Wind_MINMAX_DATA With {.Time = time, .MinWind = 2, .MaxWind = 6})
        Next
        Dim t As New ArrayList, w As New ArrayList
        Assert.True(cbc.ReadWindMinMaxTableData(t, w))
        ' Each record's daily curve starts just after its own time, as the QN and temperature curves do.
        Assert.Equal(100.001, CDbl(t(0)), 6)
        ' Each record adds 50 points, so Count − 50 is the first point of the last record's curve,
        ' 0.001 after its time of 102.
        Assert.Equal(102.001, CDbl(t(t.Count - 50)), 6)
    End Sub

    <Fact>
    Public Sub CTMinMaxTableFileRepeatsOnTheTemperatureRepeatFlag()
        Dim fe As New SYMENIAFrontEndModelSource()
        ' A unique temporary folder keeps test runs apart; the writer puts its file in the "input"
        ' subfolder, which must already exist.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ClimateTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "input"))
        fe.GlobalModelSettings.Result_Files_Path = folder & "\"
        fe.GlobalModelSettings.ModelSettings.EndTime = 45
        Dim cbc As New Climate.CBC With {.CBCIndex = 7, .ModelSettings = fe.GlobalModelSettings, .RepeatFBCData = True}
        cbc.CTMinMaxDataList = New ArrayList
        For k As Integer = 0 To 2
            cbc.CTMinMaxDataList.Add(New Climate.CT_MINMAX_DATA With {.Time = 10 * k, .MinTemp = 1 + k, .MaxTemp = 5 + k})
        Next
        fe.GlobalModelSettings.CBCList = New ArrayList From {cbc}
        Dim file As String = Path.Combine(folder, "input", "ct.tbd")
        ' the precipitation repeat flag leaves the temperature series as it is
        Assert.True(SYMENIAWriteFiles.Write_CTDetailedTableFile(fe, 7, "ct.tbd", 0, "t", "s"))
        ' The file format is a header of name and count, a line of times, a blank line, "Data", a
        ' blank line, and then the values, here the MinTemp column 1 2 3.
        Assert.Equal({"t 3", "0 10 20 ", "", "Data", "", "1 2 3 "}, IO.File.ReadAllLines(file))
        cbc.RepeatFBCData = False
        cbc.RepeatCTMinMaxData = True
        Assert.True(SYMENIAWriteFiles.Write_CTDetailedTableFile(fe, 7, "ct.tbd", 0, "t", "s"))
        ' Once repeated, the record at 20 opens a new cycle with the first value, so the values
        ' run 1 2 1 2 1 2 rather than keeping the 3.
        Assert.Equal({"t 6", "0 10 20 30 40 50 ", "", "Data", "", "1 2 1 2 1 2 "}, IO.File.ReadAllLines(file))
    End Sub

    <Fact>
    Public Sub GPMaximumIncrementLimitSetsTheMinimumToAHundredthOfIt()
        ' The test checks how the GP solver time increments are reduced when a climate BC needs a
        ' smaller maximum increment.
        Dim fe As New SYMENIAFrontEndModelSource() With {.TransientProblem = True}
        fe.SetCurrentSolver(GlobalSettings.SOLVER.GP)
        Dim gp = fe.GlobalModelSettings.GPSolverSettings
        gp.MaximumTimeIncrement = 1
        gp.InitialTimeIncrement = 0.5
        gp.MinimumTimeIncrement = 0.1
        ' the user answers Yes to the offer to reduce the increments
        Using answer As New Windows.Forms.Timer With {.Interval = 200}
            AddHandler answer.Tick, Sub() Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToList().ForEach(Sub(f) f.DialogResult = Windows.Forms.DialogResult.Yes)
            answer.Start()
            Climate.Set_MaxTimeInc(fe, 0.005, "TR_whenClimateBCApplied")
        End Using
        Assert.Equal(0.005, gp.MaximumTimeIncrement)
        ' With the maximum at 0.005, the initial increment becomes a tenth of it (0.0005) and the
        ' minimum a hundredth (0.00005).
        Assert.Equal(0.0005, gp.InitialTimeIncrement, 12)
        Assert.Equal(0.00005, gp.MinimumTimeIncrement, 12)
    End Sub

    <Fact>
    Public Sub SaturationVapourPressureIsAnSVFluxVariableOnly()
        ' "uvsat" must count as an SV flux variable but not as an SV heat variable.
        Assert.True(Climate.GetEBCVariableSVFlux("uvsat"))
        Assert.False(Climate.GetEBCVariableSVHeat("uvsat"))
    End Sub

    <Fact>
    Public Sub NetRadiationRecordWithEqualMinAndMaxIsRead()
        ' With AVERAGE, each min/max record gives the mean, so (100 + 300)/2 and (200 + 200)/2
        ' both give 200.
        Dim cbc As New Climate.CBC With {.QNType = Climate.INTERPOLATION_METHOD.AVERAGE}
        cbc.QNDetailedDataList = New ArrayList From {New Climate.QN_MINMAX_DATA With {.Time = 0, .MinRadiation = 100, .MaxRadiation = 300},
                                                     New Climate.QN_MINMAX_DATA With {.Time = 1, .MinRadiation = 200, .MaxRadiation = 200},
                                                     New Climate.QN_MINMAX_DATA With {.Time = 2, .MinRadiation = 100, .MaxRadiation = 300}}
        Dim t As New ArrayList, qn As New ArrayList
        Assert.True(cbc.ReadQNDetailedTableData(t, qn))
        ' The middle record produces the points 0.95 and 1.05, which shows that a record with
        ' equal min and max is kept rather than dropped.
        Assert.Equal({0.0, 0.95, 1.05, 1.95, 2.0}, t.Cast(Of Double)())
        Assert.Equal({200.0F, 200, 200, 200, 200}, qn.Cast(Of Single)())
    End Sub

    <Fact>
    Public Sub RepeatedWindAndNetRadiationSeriesRunOnToTheModelEnd()
        Dim settings As New SVSFEModelSettings()
        settings.ModelSettings.EndTime = 10
        Dim cbc As New Climate.CBC With {.ModelSettings = settings, .RepeatAllClimateData = True, .WindType = Climate.INTERPOLATION_METHOD.LINEAR, .RHAType = Climate.INTERPOLATION_METHOD.LINEAR}
        cbc.WindDataList = New ArrayList
        cbc.RHADataList = New ArrayList
        For k As Integer = 0 To 4
            cbc.WindDataList.Add(New Climate.Wind_DATA With {.Time = k / 2, .Wind = k + 1})
            cbc.RHADataList.Add(New Climate.RHA_DATA With {.Time = k / 2, .RHA = k + 1})
        Next
        Dim t As New ArrayList, w As New ArrayList, rt As New ArrayList, rh As New ArrayList
        Assert.True(cbc.ReadWindTableData(t, w))
        Assert.True(cbc.ReadRHATableData(rt, rh))
        Assert.Equal(rt.Cast(Of Double)(), t.Cast(Of Double)())
        ' step records (0, 1) (10, 2) (20, 3) (30, 4) (40, 5) to end 100
        settings.ModelSettings.EndTime = 100
        cbc.WindType = Climate.INTERPOLATION_METHOD.STEP_FUNCTION
        cbc.QNType = Climate.INTERPOLATION_METHOD.STEP_FUNCTION
        cbc.QNDataList = New ArrayList
        For k As Integer = 0 To 4
            cbc.WindDataList(k) = New Climate.Wind_DATA With {.Time = 10 * k, .Wind = k + 1}
            cbc.QNDataList.Add(New Climate.QN_DATA With {.Time = 10 * k, .Radiation = k + 1})
        Next
        For Each qn As Boolean In {False, True}
            t.Clear() : w.Clear()
            Assert.True(If(qn, cbc.ReadQNTableData(t, w), cbc.ReadWindTableData(t, w)))
            ' Steps ramp over ±0.5 around each record, giving 0, 9.5, 10.5, …, 39.5, 40.5; at 40.5
            ' the next cycle starts with the first value 1, so the record 5 is not used.
            Assert.Equal({39.5, 40.5}, {CDbl(t(7)), CDbl(t(8))})
            Assert.Equal({4.0F, 1.0F}, {CSng(w(7)), CSng(w(8))})
            ' The cycle length is 40, so 100 lies at 80 + 20; the jump from 2 to 3 spans 99.5 to
            ' 100.5, and the end point at 100 takes its midpoint, 2.5.
            Assert.Equal((100.0, 2.5F), (CDbl(t(t.Count - 1)), CSng(w(w.Count - 1))))
            ' The expanded times must already be in ascending order.
            Assert.Equal(t.Cast(Of Double)().OrderBy(Function(x) x), t.Cast(Of Double)())
        Next
    End Sub

    <Fact>
    Public Sub PrecipitationTimeDiscretizationSurvivesACloneSet()
        Dim cbc As New Climate.CBC With {.TDiscretization = 0.1F}
        ' The clone set is a snapshot, so a later change to the CBC must not alter it.
        Dim saved As New Climate.CBC.CloneContainerSet(cbc)
        cbc.TDiscretization = 0.5F
        cbc.SetFromCloneSet(saved)
        Assert.Equal(0.1F, cbc.TDiscretization)
    End Sub

    <Fact>
    Public Sub MeltFactorAtTheMinimumLimitIsInRange()
        Dim fe As New SYMENIAFrontEndModelSource()
        Dim melt As New DegreeDaySnowMelting()
        ' The lower limit itself counts as in range, while a negative factor is rejected.
        Assert.True(melt.CheckMeltFactorRange(fe, melt.GetMinMeltingFactorLimit(fe)))
        Assert.False(melt.CheckMeltFactorRange(fe, -0.001))
    End Sub

    <Fact>
    Public Sub TotalSnowWaterEquivalentOfStepEvents()
        Dim snow As New SnowPrecipitationProperties()
        For k As Integer = 0 To 2
            ' The second arguments are 1, 2 and 3, whose sum of 6 is what GetTotalSWE must return
            ' under the step method.
            snow.AddSnowEvent(k, k + 1)
        Next
        snow.CurrentMethod = SNOW_PRECIPITATION_METHOD.Step_Time_Data
        Assert.Equal(6.0, snow.GetTotalSWE())
    End Sub

    <Fact>
    Public Sub DailyCurvesFallBackToConstantInAnHourModel()
        Dim fe As New SYMENIAFrontEndModelSource()
        ' With an hour time unit, validation replaces the daily sine and smooth-cosine curves with
        ' CONSTANT for temperature, humidity and radiation.
        fe.GlobalModelSettings.UnitS.time = "hour"
        For Each method In {Climate.INTERPOLATION_METHOD.SIN_FUNCTION, Climate.INTERPOLATION_METHOD.SMOOTH_COS_FUNCTION}
            Dim cbc As New Climate.CBC With {.CBCIndex = 1, .CTType = method, .RHAType = method, .QNType = method}
            fe.SYMENIAValidate_ClimateOptions_One(cbc)
            Assert.Equal({Climate.INTERPOLATION_METHOD.CONSTANT, Climate.INTERPOLATION_METHOD.CONSTANT, Climate.INTERPOLATION_METHOD.CONSTANT}, {cbc.CTType, cbc.RHAType, cbc.QNType})
        Next
    End Sub

    <Fact>
    Public Sub StepNFactorSeriesWithARepeatedTimeStepsFromTheEarlierRecord()
        Dim cbc As New Climate.CBC With {.NFactorType = Climate.INTERPOLATION_METHOD.STEP_FUNCTION}
        cbc.NFACTORDataList = New ArrayList From {New Climate.NFACTOR_DATA With {.Time = 0, .nfactor = 0.5F}, New Climate.NFACTOR_DATA With {.Time = 10, .nfactor = 0.7F},
                                                  New Climate.NFACTOR_DATA With {.Time = 10, .nfactor = 0.9F}, New Climate.NFACTOR_DATA With {.Time = 20, .nfactor = 1.0F}}
        Dim t As New ArrayList, n As New ArrayList
        Assert.True(cbc.ReadNFactorTableData(t, n))
        ' of the two records at time 10 only the last is used; its step starts from the record at 0
        Assert.Equal({0.0, 9.5, 10.5, 19.5, 20.0}, t.Cast(Of Double)())
        Dim expected() As Single = {0.5F, 0.5F, 0.9F, 0.9F, 0.95F}
        For k As Integer = 0 To expected.Length - 1
            Assert.Equal(expected(k), CSng(n(k)), 5)
        Next
    End Sub

    <Fact>
    Public Sub PatchStormBeforeADryRecordEndsAtZeroAndKeepsItsVolume()
        ' The storm of each record is fitted between fractions 0.25 and 0.75 of its interval, with
        ' points every 0.1.
        Dim cbc As New Climate.CBC With {.CorrectionOption = Climate.FBC_CORRECTION_OPTIONS.GLOBAL_SPECIFICATION, .IStart = 0.25F, .IEnd = 0.75F, .TDiscretization = 0.1F}
        cbc.FBCDataList = New ArrayList From {New Climate.FBC_DATA With {.time = 0, .flux = 1}, New Climate.FBC_DATA With {.time = 1, .flux = 0},
                                              New Climate.FBC_DATA With {.time = 2, .flux = 1}}
        Dim t As New List(Of Double), p As New List(Of Double)
        ' The daily total of 1 is concentrated into half a day, so its intensity peaks above 1,
        ' yet the trapezoid sum from 0 to 1 must still give a volume of 1.
        Assert.True(cbc.Read_PrecipitationTableData(False, t, p))
        ' the storm of day 0 closes with a zero at its end, 0.75, before the dry record of day 1
        Dim k As Integer = t.IndexOf(1.0)
        Assert.Equal((0.75, 0.0), (t(k - 1), p(k - 1)))
        Dim volume As Double = 0
        For j As Integer = 1 To k
            volume += (t(j) - t(j - 1)) * (p(j) + p(j - 1)) / 2
        Next
        ' The volume is checked to 2 decimals, which allows for the discretization step.
        Assert.Equal(1.0, volume, 2)
    End Sub

    <Fact>
    Public Sub OsmoticSuctionKeepsItsValueWhenOnlyTheTimeUnitChanges()
        Dim osmotic As New OsmoticProperties With {.OsmoticConstant = 100}
        ' The osmotic constant has no time dimension, so a day-to-hour change must leave it at
        ' 100.
        osmotic.ConvertUnit(GeneralDEF.UNIT_TYPE.METRIC, "day", GeneralDEF.UNIT_TYPE.METRIC, "hour")
        Assert.Equal(100.0, osmotic.OsmoticConstant.Value)
    End Sub

    <Fact>
    Public Sub SmoothedStepCurveWithFewerPointsThanIntervalsHasFiniteTimes()
        Dim x As New ArrayList, y As New ArrayList
        ' With a width of 1, the ramps around 1, 2 and 3 span 0.5–1.5, 1.5–2.5 and 2.5–3.0 (cut at
        ' the last time), so adjacent ramps share the times 1.5 and 2.5.
        Assert.True(Climate.STEP_FUNCTION(New ArrayList From {0.0, 1.0, 2.0, 3.0}, New ArrayList From {1.0, 2.0, 3.0, 4.0}, x, y, 1))
        Assert.Equal({0.0, 0.5, 1.5, 1.5, 2.5, 2.5, 3.0}, x.Cast(Of Double)())
        ' Even with these zero-width intervals, every y value must be a number.
        Assert.True(y.Cast(Of Double)().All(Function(v) Not Double.IsNaN(v)))
    End Sub

    <Fact>
    Public Sub AirTemperatureRecordsWithAndWithoutATimeSort()
        ' 20 records with days 19 down to 1, where the records at positions 0 and 9 (day 11) have no day
        Dim records As New List(Of AirTemperatureRecord)
        For k As Integer = 0 To 19
            ' Records 1 to 19 get time 20 − k; k = 9 would have been day 11, so day 11 is absent,
            ' and 20 records take List.Sort past its insertion-sort size of 16.
            records.Add(If(k = 0 OrElse k = 9, New AirTemperatureRecord(), New AirTemperatureRecord(20 - k, 5)))
        Next
        records.Sort()
        ' Records without a time sort before all timed records, followed by the 18 days in
        ' ascending order.
        Assert.False(records(0).Time.HasValue OrElse records(1).Time.HasValue)
        Assert.Equal(Enumerable.Range(1, 19).Where(Function(d) d <> 11).Select(Function(d) CDbl(d)), records.Skip(2).Select(Function(r) r.Time.Value))
    End Sub

    <Fact>
    Public Sub SnowDepthFileIsReadBackAfterItIsWritten()
        Dim fe As New SYMENIAFrontEndModelSource()
        ' A unique temporary file keeps test runs apart.
        Dim file As String = Path.Combine(Path.GetTempPath(), "snowdepth-" & Guid.NewGuid().ToString("N") & ".txt")
        Dim cover As New HWangSnowCover With {.CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_Data}
        cover.AddSnowDepthData(New SnowDepthDistribution With {.Time = 0, .Depth = 0.1F})
        cover.AddSnowDepthData(New SnowDepthDistribution With {.Time = 5, .Depth = 0.3F})
        cover.WriteData(fe, file)
        ' an editor often leaves a blank line at the end
        IO.File.AppendAllText(file, Environment.NewLine)
        Dim back As New HWangSnowCover With {.CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_Data}
        Assert.True(back.ReadData(file, False))
        Assert.Equal({5.0F, 0.3F}, {back.SnowDepthData(1).Time.Value, back.SnowDepthData(1).Depth.Value})
        Assert.Equal(2, back.SnowDepthData.Count)
    End Sub

    <Fact>
    Public Sub MeltFactorFileIsAddedToTheDataWhenAppending()
        Dim file As String = Path.Combine(Path.GetTempPath(), "meltfactor-" & Guid.NewGuid().ToString("N") & ".txt")
        ' The first line is a header; the two data lines follow it.
        IO.File.WriteAllLines(file, {"time(day) snow_melt_factor(m/day/C)", "10 0.002", "20 0.003"})
        Dim melt As New DegreeDaySnowMelting()
        melt.AddMeltFactorData(0, 0.001F)
        ' With the append flag set, the existing record at 0 stays ahead of the two read from the
        ' file.
        Assert.True(melt.ReadData(file, True))
        Assert.Equal({0.0F, 10, 20}, melt.MeltingFactorData.Select(Function(d) d.KeyValue))
    End Sub

    <Fact>
    Public Sub ChangingOnlyTheTimeUnitLeavesSnowDensitiesAsTheyAre()
        Dim compaction As New SnowCompactionProperties With {.SnowDensityConstant = 300}
        compaction.NewSnowDensity.MinNewSnowDensity = 100
        compaction.ConvertUnit(GeneralDEF.UNIT_TYPE.METRIC, "day", GeneralDEF.UNIT_TYPE.METRIC, "hour")
        ' Densities have no time dimension, so a change from day to hour must leave both values
        ' unchanged.
        Assert.Equal(100.0, CDbl(compaction.NewSnowDensity.MinNewSnowDensity.Value), 6)
        Assert.Equal(300.0, CDbl(compaction.SnowDensityConstant.Value), 6)
    End Sub

    <Fact>
    Public Sub ConvectionCoefficientGetsItsDefaultOnceAndKeepsTheUserValue()
        Dim fe As New SYMENIAFrontEndModelSource()
        fe.GlobalModelSettings.UnitS.time = "day"
        fe.GlobalModelSettings.CBCList = New ArrayList
        Dim cbc As Climate.CBC = fe.CreateNewClimateBC("air")
        ' The default of 50 per second is 4,320,000 per day.
        Assert.Equal(4320000.0, cbc.ConvectionBC.ConvectionCoefficientConst, 0)
        cbc.ConvectionBC.ConvectionCoefficientConst = 30.0F
        ' Validation after a user edit must keep the value 30 and not restore the default.
        fe.SYMENIAValidate_ClimateOptions_One(cbc)
        Assert.Equal(30.0F, cbc.ConvectionBC.ConvectionCoefficientConst)
    End Sub

    <Fact>
    Public Sub SwitchingToImperialConvertsTheSnowCoverTemperaturesAndMinimumDepth()
        Dim cover As New SnowCover With {.MinRainTemperature = 2, .MaxSnowTemperature = 0, .MinSnowDepth = 0.003}
        cover.ConvertUnit(GeneralDEF.UNIT_TYPE.METRIC, "day", GeneralDEF.UNIT_TYPE.IMPERIAL, "day")
        ' 2 °C gives 2·1.8 + 32 = 35.6 °F and 0 °C gives 32 °F; the minimum depth changes from
        ' metres to feet with the factor 3.28084.
        Assert.Equal(35.6, cover.MinRainTemperature.Value, 4)
        Assert.Equal(32.0, cover.MaxSnowTemperature.Value, 4)
        Assert.Equal(0.003 * 3.28084, cover.MinSnowDepth.Value, 6)
    End Sub

End Class
