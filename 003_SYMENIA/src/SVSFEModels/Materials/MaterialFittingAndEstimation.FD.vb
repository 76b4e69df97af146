' Fits grain-size distribution curves and derives class percentages, characteristic diameters and
' graphical statistics for a GrainsizeDistribution record. CalResults runs the whole chain:
' calculateFits fits the unimodal or bimodal parameters through Curve_Fit_Grainsize, then
' calculatePercents turns those parameters (or raw data) into USCS, USDA and AASHTO fractions plus
' D-values, and finally calculateStats converts the D-values into phi-based statistics. Each step
' writes its results onto the record, and the next step reads them back from there, so the order
' must be kept. CalPercentagesAndStats reruns only the last two steps with the parameters already
' stored. Failures are reported as False, with some reasons added to the shared ErrorMsg list.
Imports SYMENIA.SYMENIAUtilities
Namespace SVSFEModels.Materials
Partial Public Class MaterialFittingAndEstimation

    ''' <summary>
    ''' Shared by every caller: the fitting and percentage routines append human-readable messages
    ''' here, and entries from earlier calls stay in the list.
    ''' </summary>
    Public Shared ErrorMsg As List(Of String) = New List(Of String)
#Region "Grain size distribution"
    Partial Public Class GrainsizeDistributionMethods


        ''' <summary>
        ''' Class-limit diameters in millimetres. calculatePercents reassigns all twelve on every
        ''' call, so after a call they hold the values for the last unit type used.
        ''' </summary>
        Private Shared USDA_CLAY As Single = 0.002 'Metric + English : Maximum particle size for CLAY-class grain size
        Private Shared USDA_SILT As Single = 0.05 'Metric + English : Maximum particle size for SILT-class grain size
        Private Shared USDA_SAND As Single = 2 'Metric + English : Maximum particle size for SAND-class grain size
        Private Shared USDA_COARSE As Single = 300 'Metric + English : Maximum particle size for COARSE-class grain size
        Private Shared USCS_CLAY As Single = 0.005 'Metric + English : Maximum particle size for CLAY-class grain size
        Private Shared USCS_SILT As Single = 0.075 'Metric + English : Maximum particle size for SILT-class grain size
        Private Shared USCS_SAND As Single = 4.75 'Metric + English : Maximum particle size for SAND-class grain size
        Private Shared USCS_COARSE As Single = 300 'Metric + English : Maximum particle size for COARSE-class grain size
        Private Shared AASHTO_CLAY As Single = 0.002 'Metric + English : Maximum particle size for CLAY-class grain size
        Private Shared AASHTO_SILT As Single = 0.075 'Metric + English : Maximum particle size for SILT-class grain size
        Private Shared AASHTO_SAND As Single = 2 'Metric + English : Maximum particle size for SAND-class grain size
        Private Shared AASHTO_COARSE As Single = 300 'Metric + English : Maximum particle size for COARSE-class grain size
        ''' <summary>
        ''' Does nothing for Nothing; otherwise hands the record to the three reset helpers,
        ''' clearing fits, percentages and statistics in that order.
        ''' </summary>
        Public Shared Sub ResetCalculationsData(ByVal aGrainsize As GrainsizeDistribution, ByVal unitType As GeneralDEF.UNIT_TYPE)
            If aGrainsize Is Nothing Then Exit Sub

            'reset all calculated values
            ResetFits(aGrainsize, unitType)
            ResetPercentages(aGrainsize)
            ResetStats(aGrainsize)
        End Sub
        ''' <summary>
        ''' Full pipeline: fit, validate the fitted inputs, compute percentages, then statistics
        ''' only when the diameter inputs validate. Mode names are compared case-sensitively here,
        ''' and any exception ends the call silently with no result.
        ''' </summary>
        Public Shared Sub CalResults(ByVal aGrainsize As GrainsizeDistribution, ByVal unitType As GeneralDEF.UNIT_TYPE)
            Try
                If Not calculateFits(aGrainsize) Then Exit Sub 'fit results need to be calculated first

                ' An unrecognised mode passes this check, but calculatePercents then returns False
                ' for it, so nothing further is written.
                Select Case aGrainsize.Grainsize_Stats
                    Case "Unimodal"
                        If Not aGrainsize.IsUnimodalValidated Then Exit Sub 'Unimodal inputs values invalid
                    Case "Bimodal"
                        If Not aGrainsize.IsBimodalValidated Then Exit Sub  'Bimodal inputs values invalid
                    Case "Data"
                        ' Data mode needs at least three points. calculateFits returns True for it
                        ' without fitting, because neither of its branches matches "Data".
                        If aGrainsize.GSDataset.Count < 3 Then Exit Sub
                    Case Else

                End Select


                ' Statistics depend on the D-values that calculatePercents stores, so they are
                ' only computed after it succeeds.
                If calculatePercents(aGrainsize, unitType) Then 'percents need to be calculated first
                    If aGrainsize.IsDiameterValidated Then 'check if dm and hrgr inputs are valid
                        calculateStats(aGrainsize)
                    End If
                End If
            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Recomputes percentages and statistics from the fit parameters already on the record,
        ''' without refitting. Unlike CalResults, it compares the mode case-insensitively, skips the
        ''' diameter validation, and logs exceptions to ErrorMsg.
        ''' </summary>
        Public Shared Function CalPercentagesAndStats(ByVal aGrainsize As GrainsizeDistribution, ByVal unitType As GeneralDEF.UNIT_TYPE) As Boolean
            If aGrainsize Is Nothing Then Return False
            Try
                ' A mode outside the three handled cases skips every branch and reaches the final
                ' Return True without computing anything.
                Select Case aGrainsize.Grainsize_Stats.ToUpper
                    Case "UNIMODAL"
                        If aGrainsize.IsUnimodalValidated Then 'Unimodal inputs values invalid
                            If Not calculatePercents(aGrainsize, unitType) Then
                                Return False
                            Else
                                Return calculateStats(aGrainsize)
                            End If
                        Else
                            Return False
                        End If
                    Case "BIMODAL"
                        If aGrainsize.IsBimodalValidated Then  'Bimodal inputs values invalid
                            If Not calculatePercents(aGrainsize, unitType) Then
                                Return False
                            Else
                                Return calculateStats(aGrainsize)
                            End If
                        Else
                            Return False
                        End If
                    ' Data mode only requires a dataset object here; the point count is not
                    ' checked on this path.
                    Case "DATA"
                        If (aGrainsize.GSDataset Is Nothing) Then
                            Return False
                        Else
                            If Not calculatePercents(aGrainsize, unitType) Then
                                Return False
                            Else
                                Return calculateStats(aGrainsize)
                            End If
                        End If
                    Case Else
                End Select
            Catch ex As Exception
                MaterialFittingAndEstimation.ErrorMsg.Add(ex.ToString)
                Return False
            End Try
            Return True
        End Function
        ''' <summary>
        ''' Chooses the fit by mode and returns False with a logged reason when the preconditions or
        ''' the fit fail, clearing the matching *_Fit flag. Data mode and unknown modes fall through
        ''' both branches and return True.
        ''' </summary>
        Private Shared Function calculateFits(ByVal aGrainsize As GrainsizeDistribution) As Boolean
            Try

                'Copy grain data for given grain type (uni- or bi-modal) from the database 124-11-20'
                If aGrainsize.Grainsize_Stats = "Unimodal" Then
                    ' The four-point minimum applies only to measured data; for other data types
                    ' the only count check is the three-point one inside
                    ' calculationUfitParameters.
                    If aGrainsize.DataType = "Measured" AndAlso aGrainsize.getGSDatasetCount("Measured") < 4 Then
                        aGrainsize.Unimodal_Fit = False
                        MaterialFittingAndEstimation.ErrorMsg.Add("Need at least " & 4 & " points to fit curve")
                        Return False
                    End If

                    ' The non-short-circuit And evaluates both validations; either invalid value
                    ' rejects the fit.
                    If Not (Validator.IsValidDouble(aGrainsize.Smallest_Particle_Size) And Validator.IsValidDouble(aGrainsize.hrgr)) Then
                        MaterialFittingAndEstimation.ErrorMsg.Add("Both dm and hrgr cannot be empty.")
                        aGrainsize.Unimodal_Fit = False
                        Return False
                    Else
                        If Not calculationUfitParameters(aGrainsize) Then
                            aGrainsize.Unimodal_Fit = False
                            MaterialFittingAndEstimation.ErrorMsg.Add("Calculation for Unimodal fit parameters failed.")
                            Return False
                        End If
                    End If
                ElseIf aGrainsize.Grainsize_Stats = "Bimodal" Then
                    ' The bimodal fit is allowed only for measured data with at least six points;
                    ' every other data type is rejected with the same six-point message.
                    If aGrainsize.DataType = "Measured" Then
                        If aGrainsize.getGSDatasetCount("Measured") < 6 Then
                            aGrainsize.Bimodal_Fit = False
                            MaterialFittingAndEstimation.ErrorMsg.Add("Need at least " & 6 & " points to fit curve")
                            Return False
                        End If
                    Else
                        aGrainsize.Bimodal_Fit = False
                        MaterialFittingAndEstimation.ErrorMsg.Add("Need at least " & 6 & " points to fit curve")
                        Return False
                    End If

                    ' Only hrbi is checked here; an invalid smallest particle size is replaced by
                    ' 0 inside calculationBfitParameters.
                    If Validator.IsValidDouble(aGrainsize.hrbi) = False Then
                        aGrainsize.Bimodal_Fit = False
                        MaterialFittingAndEstimation.ErrorMsg.Add("hrbi cannot be empty.")
                        Return False
                    Else
                        If Not calculationBfitParameters(aGrainsize) Then
                            aGrainsize.Bimodal_Fit = False
                            MaterialFittingAndEstimation.ErrorMsg.Add("Calculation for Bimodal fit parameters failed.")
                            Return False
                        End If
                    End If

                End If
            Catch ex As Exception
                ' An exception fails the fit without adding a message or clearing the fit flag.
                Return False
            End Try
            Return True

        End Function
        ''' <summary>
        ''' Builds a 24-entry result list: indices 0–3 USCS, 4–7 USDA and 8–11 AASHTO percentages
        ''' (clay, silt, sand, coarse), 12–22 the D5…D95 diameters, and 23 the effective grain size.
        ''' The list is then copied onto the record in that order.
        ''' </summary>
        Private Shared Function calculatePercents(ByVal aGrainsize As GrainsizeDistribution, ByVal unitType As GeneralDEF.UNIT_TYPE) As Boolean
            If aGrainsize Is Nothing Then Return False
            Dim effective_size As Double
            Dim gr_dia As New List(Of Double)
            Dim gr_den As New List(Of Double)
            Dim gr_dem As New List(Of Double)
            Dim gr_dea As New List(Of Double)
            Dim gr_dec As New List(Of Double)

            Try
                ' For English units each metric limit is multiplied by 0.03937 to convert
                ' millimetres to inches; for example, 4.75 mm becomes about 0.187 in.
                USDA_CLAY = IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 0.002, 0.002 * 0.03937)
                USDA_SILT = IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 0.05, 0.05 * 0.03937)
                USDA_SAND = IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 2, 2 * 0.03937)
                USDA_COARSE = IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 300, 300 * 0.03937)

                USCS_CLAY = IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 0.005, 0.005 * 0.03937)
                USCS_SILT = IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 0.075, 0.075 * 0.03937)
                USCS_SAND = IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 4.75, 4.75 * 0.03937)
                USCS_COARSE = IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 300, 300 * 0.03937)

                AASHTO_CLAY = IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 0.002, 0.002 * 0.03937)
                AASHTO_SILT = IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 0.075, 0.075 * 0.03937)
                AASHTO_SAND = IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 2, 2 * 0.03937)
                AASHTO_COARSE = IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 300, 300 * 0.03937)

                'AFTER NO EXCEPTION THROWING OUT, WE CAN CONTINUE THE OTHER CALCULATION
                'Calculate Grain percent and grain diameter
                If aGrainsize.Grainsize_Stats = "Unimodal" Then
                    ' The fitted parameters must already be on the record; the unimodal path reads
                    ' agr, ngr, mgr, hrgr and the smallest particle size.
                    gr_dia = Cal_Percentage_Uni(aGrainsize.agr, aGrainsize.ngr, aGrainsize.mgr, aGrainsize.hrgr, aGrainsize.Smallest_Particle_Size, unitType)
                ElseIf aGrainsize.Grainsize_Stats = "Bimodal" Then
                    gr_dia = Cal_Percentage_Bi(aGrainsize.Bimodal_Split, aGrainsize.abi, aGrainsize.nbi, aGrainsize.mbi, aGrainsize.jbi, aGrainsize.kbi, aGrainsize.lbi, aGrainsize.hrbi, aGrainsize.Smallest_Particle_Size, unitType)
                ElseIf aGrainsize.Grainsize_Stats = "Data" Then

                    ' Data mode reads the raw measured points in "IN" order and wraps them between
                    ' two end points before interpolation.
                    gr_dea.Clear()
                    gr_dec.Clear()
                    GrainsizeDistribution.Get_Grain_Experimental(aGrainsize, gr_den, gr_dem, "IN")
                    gr_dea.Clear()
                    gr_dec.Clear()
                    ' A near-zero diameter paired with fraction 0.0 and a 300 mm (or
                    ' inch-equivalent) diameter paired with fraction 1.0 bracket the measured
                    ' points, so every class limit and D-value falls within the data range.
                    gr_dea.Add(CSng(IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 0.00001, 0.00001 * 0.03937)))
                    gr_dec.Add(0.0)
                    gr_dea.AddRange(gr_den)
                    gr_dec.AddRange(gr_dem)
                    gr_dea.Add(CSng(IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 300, 300 * 0.03937)))
                    gr_dec.Add(1.0)

                    ' Whichever mode is taken, the percentage function must return 23 values for
                    ' the count check below to pass once the effective size is appended.
                    gr_dia = Cal_Percentage_Data(gr_dea, gr_dec, unitType)
                Else
                    Return False

                End If

                'Get effective grain size diameter
                GrainsizeDistribution.Get_Grain_Experimental(aGrainsize, gr_den, gr_dem, "IN")
                ' The effective diameter always comes from the raw measured points, whatever the
                ' mode, so the lists are refilled from a fresh read here.
                gr_dea.Clear()
                gr_dec.Clear()
                gr_dea.AddRange(gr_den)
                gr_dec.AddRange(gr_dem)
                effective_size = Calc_EffGrainDia(gr_dea, gr_dec, 3)
                gr_dia.Add(effective_size)

                ' Any other length means the percentage function did not return the expected
                ' layout, and nothing is written to the record.
                If gr_dia.Count <> 24 Then
                    Return False
                End If

                'display percents and effective diameter
                aGrainsize.USCS_Percent_Clay = gr_dia(0) 'clay percent
                aGrainsize.USCS_Percent_Silt = gr_dia(1) 'silt percent
                aGrainsize.USCS_Percent_Sand = gr_dia(2) 'sand percent
                aGrainsize.USCS_Percent_Coarse = gr_dia(3) 'coarse percent
                If aGrainsize.IsUSCSPercentageValidated Then
                    aGrainsize.USCSPercentTotal = gr_dia(0) + gr_dia(1) + gr_dia(2) + gr_dia(3) 'Total precent linear = 100
                End If

                aGrainsize.USDA_Percent_Clay = gr_dia(4) 'precent linear 0-0.002mm
                aGrainsize.USDA_Percent_Silt = gr_dia(5) 'precent linear 0.002-0.05
                aGrainsize.USDA_Percent_Sand = gr_dia(6) 'precent linear 0.05-2mm
                aGrainsize.USDA_Percent_Coarse = gr_dia(7) '>2mm
                If aGrainsize.IsUSDAPercentageValidated Then
                    aGrainsize.USDAPercentTotal = gr_dia(4) + gr_dia(5) + gr_dia(6) + gr_dia(7) 'Total precent linear = 100
                End If

                aGrainsize.AASHTO_Percent_Clay = gr_dia(8)  'clay percent
                aGrainsize.AASHTO_Percent_Silt = gr_dia(9) 'silt percent
                aGrainsize.AASHTO_Percent_Sand = gr_dia(10) 'sand percent
                aGrainsize.AASHTO_Percent_Coarse = gr_dia(11) 'coarse percent
                If aGrainsize.IsAASHTOPercentageValidated Then
                    aGrainsize.AASHTOPercentTotal = gr_dia(8) + gr_dia(9) + gr_dia(10) + gr_dia(11)  'Total precent linear = 100
                End If

                ' D-values are stored next because calculateStats reads them back from these
                ' properties.
                aGrainsize.D5 = gr_dia(12)
                aGrainsize.D10 = gr_dia(13)
                aGrainsize.D16 = gr_dia(14)
                aGrainsize.D20 = gr_dia(15)
                aGrainsize.D25 = gr_dia(16)
                aGrainsize.D30 = gr_dia(17)
                aGrainsize.D50 = gr_dia(18)
                aGrainsize.D60 = gr_dia(19)
                aGrainsize.D75 = gr_dia(20)
                aGrainsize.D84 = gr_dia(21)
                aGrainsize.D95 = gr_dia(22)
                ' Appended last by this method, so it is always at index 23.
                aGrainsize.Effective_Grain_Diameter = gr_dia(23)

            Catch ex As Exception
                Return False
            End Try
            Return True 'Successfully calculated percentage
        End Function
        ''' <summary>
        ''' Converts the stored D-values into phi values and combines them into graphical
        ''' statistics. Any result whose denominator or inputs are unsuitable keeps its default of
        ''' 0, and all results are written back only after every step succeeds.
        ''' </summary>
        Private Shared Function calculateStats(ByVal aGrainsize As GrainsizeDistribution) As Boolean
            If aGrainsize Is Nothing Then Return False
            Dim ii As Integer
            Dim s1 As Double
            Dim s2 As Double
            Dim s3 As Double
            Dim s4 As Double
            Dim s5 As Double
            Dim s6 As Double
            Dim s7 As Double
            Dim s8 As Double
            Dim s9 As Double
            Dim s10 As Double
            Dim s11 As Double
            Dim s12 As Double
            Dim s13 As Double
            Dim s14 As Double
            Dim s15 As Double
            Dim s16 As Double
            Dim s17 As Double
            Dim s18 As Double
            Dim s20 As Double
            Dim s21 As Double
            Dim s19 As Double
            Dim s22 As Double
            Dim s23 As Double
            Dim s24 As Double
            Dim s25 As Double
            Dim s26 As Double
            Dim s27 As Double
            Dim s28 As Double
            Dim s29 As Double
            Dim s30 As Double
            Dim gr_d As New List(Of Double)
            Dim gr_p As New List(Of Double)
            Dim pb_d As New List(Of Double)
            Dim pb_p As New List(Of Double)
            Dim dz As Double
            ' Dividing log10(d) by 0.30103 rescales to base 2. For example, d = 0.25 gives log10 =
            ' -0.60206, divided by 0.30103 is -2, negated is 2. A zero D-value gives an infinite
            ' phi rather than an exception.
            dz = 0.30103

            'After no exception throw out, then we can to statics calculation
            '4.2    Setup and initialize variables
            Try
                s1 = aGrainsize.D5
                s2 = aGrainsize.D10
                s3 = aGrainsize.D16
                s4 = aGrainsize.D20
                s5 = aGrainsize.D25
                s6 = aGrainsize.D30
                s7 = aGrainsize.D50
                s8 = aGrainsize.D60
                s9 = aGrainsize.D75
                s10 = aGrainsize.D84
                s11 = aGrainsize.D95

                ' The mode is taken from the raw measured data read in "DE" order, not from the
                ' fitted curve, and the points are copied into separate lists before Calc_Mode is
                ' called.
                GrainsizeDistribution.Get_Grain_Experimental(aGrainsize, gr_d, gr_p, "DE")

                For ii = 0 To gr_d.Count - 1
                    pb_d.Add(gr_d(ii))
                    pb_p.Add(gr_p(ii))
                Next

                s20 = Calc_Mode(pb_d, pb_p)   'mode
                ' s12, s13, s14, s15, s16, s17 and s18 are the phi values of D50, D16, D84, D25,
                ' D75, D5 and D95 respectively.
                s12 = -(Math.Log10(s7) / dz)
                s13 = -(Math.Log10(s3) / dz)
                s14 = -(Math.Log10(s10) / dz)
                s18 = -(Math.Log10(s11) / dz)
                s17 = -(Math.Log10(s1) / dz)
                s15 = -(Math.Log10(s5) / dz)
                s16 = -(Math.Log10(s9) / dz)

                'add median '
                s19 = s12

                'final step, calculate statistical parameters
                s21 = (s13 + s12 + s14) / 3
                ' Worked example: D16 = 0.125, D50 = 0.25, D84 = 0.5 give phi 3, 2 and 1. The mean
                ' above is (3 + 2 + 1) / 3 = 2, and this spread is (1 - 3) / 2 = -1.
                s22 = (s14 - s13) / 2
                ' Adds the D5–D95 phi span, scaled by 6.6, to the D16–D84 term used above.
                s23 = (s14 - s13) / 4 + (s18 - s17) / 6.6
                s24 = (s15 + s16 - 2 * s19) / 2
                ' Each ratio is computed only when its denominator is nonzero; otherwise the
                ' skewness or kurtosis stays 0.
                If ((s14 - s13) <> 0) Then
                    s25 = (s13 + s14 - 2 * s12) / (s14 - s13)
                End If
                If ((s14 - s13 <> 0) And (s18 - s17 <> 0)) Then
                    s26 = (s13 + s14 - 2 * s12) / (2 * (s14 - s13)) + (s17 + s18 - 2 * s12) / (2 * (s18 - s17))
                End If
                If ((s16 - s15) <> 0) Then
                    s27 = ((s18 - s17) / (2.44 * (s16 - s15)))
                End If


                '4.6   Calculate curvature coefficients
                If ((s2 > 0) AndAlso (s6 > 0) AndAlso (s8 > 0)) Then
                    s28 = GrainsizeDistribution.Coef_Curvature(s2, s6, s8)
                    s29 = GrainsizeDistribution.Coef_Uniform(s2, s8)
                    ' Sorting index = sqrt(D75 / D25); for example, D75 = 1 and D25 = 0.25 give
                    ' sqrt(4) = 2.
                    If (s5 > 0) Then s30 = Math.Sqrt(s9 / s5)
                End If

                ' The median stored here is the phi value of D50, not a diameter.
                aGrainsize.Modes = s20
                aGrainsize.Median = s19
                aGrainsize.Graphic_Mean = s21
                aGrainsize.Phi_Quartile_Skewness = s24
                aGrainsize.Graphic_Skewness = s25
                aGrainsize.Inclusive_Graphic_Skewness = s26
                aGrainsize.Kurtosis = s27
                aGrainsize.Graphic_Standard_Deviation = s22
                aGrainsize.Inclusive_Graphic_Standard_Deviation = s23 'Inclusive Graphics Standard Deviation

                aGrainsize.Cc = s28
                aGrainsize.Cu = s29
                aGrainsize.Sorting_Index = s30

                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function
        ''' <summary>
        ''' Runs the unimodal curve fit on the record's measured points, starting from fixed initial
        ''' guesses. On success it stores the fitted parameters, final error and iteration count,
        ''' which calculatePercents later reads.
        ''' </summary>
        Private Shared Function calculationUfitParameters(ByVal aGrainsize As GrainsizeDistribution) As Boolean

            If aGrainsize Is Nothing Then Return False
            Dim agrg1 As Double
            Dim ngrg1 As Double
            Dim mgrg1 As Double
            Dim d_hrgr As Double
            Dim d_dm As Double
            Dim UfitError As Double
            Dim UfitFinalError As Double
            Dim UfitIter As Integer
            Dim xi As New List(Of Double)
            Dim yi As New List(Of Double)


            Try
                'Initial guess values for Unimodal fit
                agrg1 = CSng(1.26)
                ngrg1 = CSng(3.8)
                mgrg1 = CSng(0.8)
                d_hrgr = aGrainsize.hrgr
                d_dm = aGrainsize.Smallest_Particle_Size


                'Grain size values from 124-11-09 (New Code 2009-02-12)
                Dim point_count As Integer
                GrainsizeDistribution.Get_Grain_Experimental(aGrainsize, xi, yi, "IN")
                ' At least four points in both lists are required; with three or fewer, the fit
                ' flag is cleared and nothing is fitted.
                point_count = xi.Count

                'make sure there are enough points for calculations'
                If xi.Count <= 3 OrElse yi.Count <= 3 Then
                    aGrainsize.Unimodal_Fit = False
                    Return False
                End If

                ' Mode 1 of Curve_Fit_Grainsize with a limit of 400. When the fit reports failure,
                ' the previously stored parameters are left untouched and only the fit flag is
                ' cleared.
                If (Curve_Fit_Grainsize(400, 1, point_count, xi, yi, agrg1, ngrg1, mgrg1, d_hrgr, d_dm, UfitError, UfitFinalError, 2500.0, UfitIter)) Then
                    'load values from Curve_Fit_Grainsize to grainsizeDistribution for DB storing'
                    aGrainsize.Unimodal_Fit = True
                    aGrainsize.agr = agrg1
                    aGrainsize.ngr = ngrg1
                    aGrainsize.mgr = mgrg1
                    aGrainsize.Unimodal_Error = UfitFinalError
                    aGrainsize.UfitIter = UfitIter
                Else
                    aGrainsize.Unimodal_Fit = False
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try
            Return True 'successfully calculated Unimodal parameters

        End Function
        ''' <summary>
        ''' Searches for the split point that best divides the measured curve into a fine part and a
        ''' coarse part. Each candidate is fitted twice (fine part in mode 2, coarse part in mode
        ''' 3), and the split with the lowest summed error is kept. The fit is then repeated at that
        ''' split with more iterations, the error is recomputed over all points, and the parameters
        ''' and split fraction are stored.
        ''' </summary>
        Private Shared Function calculationBfitParameters(ByVal aGrainsize As GrainsizeDistribution) As Boolean
            If aGrainsize Is Nothing Then Return False
            Dim ptmno As Integer
            Dim ptmin_tel As Integer
            Dim abi2 As Double
            Dim nbi2 As Double
            Dim mbi2 As Double
            Dim d_hrbi As Double
            Dim d_dm As Double
            Dim abi_cut_min As Double
            Dim dabi As Double
            Dim sum1_min As Double
            Dim ptmin_cut As Integer
            Dim dial_width As Double
            Dim CalculatedError As Double = 0.0
            Dim UfitError As Double
            Dim best_fine_to_coarse_trans As Double
            Dim FitFinalError As Double
            Dim BfitError As Double

            'Grain size values from 124-11-09 (New Code 2009-02-12)
            Dim point_count As Integer
            Dim xi As New List(Of Double)
            Dim yi As New List(Of Double)

            ' Candidate splits are fitted with the short count to keep the search fast; only the
            ' chosen split is refitted with the long count.
            Const Bfit_short_count = 60
            Const Bfit_long_count = 120
            Dim xj As New List(Of Double)
            Dim yj As New List(Of Double)
            Dim biggest_fine_tel As Integer
            Dim fine_to_coarse_trans As Double

            biggest_fine_tel = 0
            fine_to_coarse_trans = 0.0
            Try
                'Initial guess values for Bimodal fit
                abi2 = CSng(1.26)
                nbi2 = CSng(3.8)
                mbi2 = CSng(0.8)

                ' Starting values for the coarse-part parameters. The same variables are passed to
                ' every candidate fit and to the final fit.
                dabi = 0.01
                dial_width = 3.0
                abi_cut_min = 0.8

                best_fine_to_coarse_trans = 0.0

                'when hrbi is an input value
                If Validator.IsValidDouble(aGrainsize.hrbi) Then
                    d_hrbi = aGrainsize.hrbi
                Else
                    d_hrbi = 0.0
                End If

                ' An invalid smallest particle size falls back to 0 instead of failing the fit.
                If Validator.IsValidDouble(aGrainsize.Smallest_Particle_Size) Then
                    d_dm = aGrainsize.Smallest_Particle_Size
                Else
                    d_dm = 0
                End If

                d_hrbi = aGrainsize.hrbi


                'Grain size values from 124-11-09 (New Code 2009-02-12)
                'Copy grain data for given grain type (uni- or bi-modal)
                GrainsizeDistribution.Get_Grain_Experimental(aGrainsize, xi, yi, "IN")

                'make sure there are enough points for calculation
                point_count = xi.Count
                ' With exactly five points, the search loop below runs zero times, the sentinel
                ' stays unchanged, and the method returns False.
                If (point_count < 5) Then
                    Return False
                End If

                'Evaluate all different bi-modal cuts
                sum1_min = 999999.0

                ' The split index ptmin_tel runs from 2 to point_count - 4; for example, eight
                ' points give candidates 2, 3 and 4.
                For ptmno = 1 To point_count - 6 + 1

                    'preliminary criterion to speed up search a bit
                    ptmin_tel = 1 + ptmno
                    ''4.9.1.  The bi-modal cut criterion given by the i.n. values
                    ''4.9.2.  is turned into a real diameter value
                    fine_to_coarse_trans = yi(ptmin_tel)
                    ' Only splits whose cumulative value at the split point lies strictly between
                    ' 0.1 and 0.9 are tried. The points from the split onward form the fine set of
                    ' point_count - ptmin_tel entries.
                    If ((fine_to_coarse_trans > 0.1) And (fine_to_coarse_trans < 0.9)) Then

                        ''4.9.3.  The screen is made empty
                        ''4.9.3.2.  The fine diameters and percent points are transfered
                        ''4.9.3.3.  Check or there are at least two grain size diameters present
                        GeneralCode.List_Transfer(xj, yj, xi, yi, ptmin_tel, point_count - ptmin_tel)
                        Dim y_min As Double
                        Dim y_max As Double
                        GeneralCode.Array_Range(point_count - ptmin_tel, yj, y_min, y_max)
                        ' A fine set whose values span 0.1 or less is too flat to fit, so the
                        ' candidate is skipped.
                        If ((y_max - y_min) > 0.1) Then


                            ''4.9.4.  The fine diameters and percent values are normalised
                            ''4.9.5.  Make a first flat guess
                            ''4.9.6.  The Unimodal fit is done on the selected set of data points
                            ''4.9.7.  The best fit cut-off diameter to be passed in as minimum diameter 
                            GeneralCode.Normalize_Min(point_count - ptmin_tel, yj, fine_to_coarse_trans, 1.0)


                            ' A failed fine-part fit ends the whole search, and splits not yet
                            ' tried are never evaluated.
                            If Not (Curve_Fit_Grainsize(Bfit_short_count, 2, point_count - ptmin_tel, xj, yj, abi2, nbi2,
                                mbi2, d_hrbi, d_dm, UfitError, FitFinalError, 2500.0, ptmin_cut)) Then
                                Exit For
                            End If


                            '4.9.8.  The coarse diameters are transfered
                            '4.9.9.  Check if we have 2 diameters present
                            GeneralCode.List_Transfer(xj, yj, xi, yi, 0, ptmin_tel)
                            ' The coarse set is points 0 to ptmin_tel - 1, normalised against the
                            ' same split value; it must also span more than 0.1.
                            GeneralCode.Array_Range(ptmin_tel, yj, y_min, y_max)
                            If ((y_max - y_min) > 0.1) Then

                                ''4.9.10.  Normalise the coarse diameters
                                ''4.9.11.  Make a flat guess from the UFIT calculation
                                ''4.9.12.  Update the unimodal error
                                GeneralCode.Normalize(ptmin_tel, yj, fine_to_coarse_trans)

                                ' Mode 3 fits the coarse part and takes abi2 from the fine fit as
                                ' an input.
                                Dim ConvergenceAcheived = Curve_Fit_Grainsize(Bfit_short_count, 3, ptmin_tel, xj, yj, dabi, dial_width, abi_cut_min, d_hrbi, d_dm, BfitError, FitFinalError, abi2, ptmin_cut)
                                ' The candidate is recorded before the convergence check, so a
                                ' split whose coarse fit did not converge can still become the
                                ' best.
                                If ((UfitError + BfitError) < sum1_min) Then
                                    sum1_min = UfitError + BfitError
                                    biggest_fine_tel = ptmin_tel
                                    best_fine_to_coarse_trans = fine_to_coarse_trans
                                End If

                                ' Non-convergence stops the search after this candidate has been
                                ' considered.
                                If (ConvergenceAcheived = False) Then
                                    Exit For
                                End If


                            End If
                        End If
                    End If
                Next ptmno

                'make sure criterion was successful
                If (sum1_min <> 999999.0) Then
                    'CALCULATION BLOCK
                    ptmin_tel = biggest_fine_tel
                    ' The sentinel 999999 changed, so at least one split passed both fits. The
                    ' best split is refitted here with the long count, repeating the same
                    ' fine-then-coarse order.
                    fine_to_coarse_trans = best_fine_to_coarse_trans
                    GeneralCode.List_Transfer(xj, yj, xi, yi, ptmin_tel, point_count - ptmin_tel)
                    GeneralCode.Normalize_Min(point_count - ptmin_tel, yj, fine_to_coarse_trans, 1.0)
                    ' The result of this fine refit is not checked; only the coarse refit below
                    ' decides success.
                    Curve_Fit_Grainsize(Bfit_long_count, 2, point_count - ptmin_tel, xj, yj, abi2, nbi2, mbi2, d_hrbi, d_dm, UfitError, FitFinalError, 2500.0, ptmin_cut)
                    GeneralCode.List_Transfer(xj, yj, xi, yi, 0, ptmin_tel)
                    GeneralCode.Normalize(ptmin_tel, yj, fine_to_coarse_trans)


                    Dim BFitConvergencePass = Curve_Fit_Grainsize(Bfit_long_count, 3, ptmin_tel, xj, yj, dabi, dial_width, abi_cut_min, d_hrbi, d_dm, BfitError, FitFinalError, abi2, ptmin_cut)
                    'RECALCULATE ERROR FOR WHOLE ARRAY OF POINTS

                    CalculatedError = GrainsizeDistribution.Recalc_Bimodal_Error(point_count, yi, xi, abi2, nbi2, mbi2, dabi, dial_width, abi_cut_min, d_hrbi, d_dm, 1.0 - fine_to_coarse_trans)
                    ' The error is recomputed over all points with both parameter sets, so the
                    ' stored error covers the whole curve rather than the two parts.
                    If (BFitConvergencePass) Then
                        'load values from Curve_Fit_Grainsize to grainsizeDistribution for DB storing using i.n. reference values
                        aGrainsize.Bimodal_Fit = True
                        aGrainsize.abi = abi2
                        aGrainsize.nbi = nbi2
                        aGrainsize.mbi = mbi2
                        aGrainsize.jbi = dabi
                        aGrainsize.kbi = dial_width
                        aGrainsize.lbi = abi_cut_min
                        ' The stored split is the complement of the split value; for example, a
                        ' split value of 0.3 stores 0.7.
                        aGrainsize.Bimodal_Split = 1.0 - fine_to_coarse_trans
                        aGrainsize.Bimodal_Error = CalculatedError
                        aGrainsize.BfitIter = ptmin_cut
                    Else
                        aGrainsize.Bimodal_Fit = False
                        Return False
                    End If
                Else
                    aGrainsize.Bimodal_Fit = False
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try

            Return True 'successfully calculated Bimodal parameters
        End Function


    End Class

#End Region


End Class

End Namespace
