' Fits and estimates unfrozen-water-content curves for a soil, and checks shear-strength
' predictions against laboratory test data. Control_Unfrozen_Fit gathers temperature and
' water-content points, either measured or from the Black PTF digitizer. It hands them to
' Curve_Fit_Froz, a quasi-Newton least-squares search over three curve parameters, and then stores
' the parameters and R² on the cooling or warming fit object. Control_Unfrozen_Estimation instead
' scores the Black PTF curves against measured points. Control_Shear reduces each shear-box or
' triaxial test to one failure record, predicts strength from fitted Peltatra & Xing SWCC
' parameters and stores the summed squared error. Failures come back as False, often with a
' message added to ErrorMsg.
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports System.Math
Imports SYMENIA.SYMENIAUtilities
Namespace SVSFEModels.Materials
Partial Public Class MaterialFittingAndEstimation
    Partial Public Class Unfrozen
        ''' <summary>
        ''' Fits the cooling or warming curve selected by Unfrozen_Fit_Method. Points come from the
        ''' soil's measured lists (USER_INPUT) or from UnfrozenFit.Digi_Unfrozen_Total (Black PTF).
        ''' They are added to fresh local lists, so the fitter can rewrite temperatures without
        ''' touching SoilData. Returns True only after the parameters and error have been stored on
        ''' the matching fit object; every other path returns False.
        ''' </summary>
        Public Shared Function Control_Unfrozen_Fit(ByVal curSoil As OneSoil) As Boolean
            If curSoil Is Nothing OrElse curSoil.UnfrozenWaterContent Is Nothing Then
                Return False
            End If
            Dim UnfrozenTotal As Integer
            Dim Iterations As Integer
            Dim FitIterations As Integer
            Dim ErrMessage As String = ""
            Dim ErrAFC As String = ""
            Dim ErrNFC As String = ""
            Dim DigiResult1, DigiResult2, DigiResult3 As Integer
            Dim Dtemp_unfrozen As New List(Of Double)
            Dim Dtemp_unfrozen_VWC As New List(Of Double)
            Dtemp_unfrozen.Clear()
            Dtemp_unfrozen_VWC.Clear()
            Dim afc, nfc, mfc As Double
            Dim afw As Double
            Dim error_frozen As Double
            ' Starting guesses for the fit. Curve_Fit_Froz refines afc, nfc and mfc in place
            ' through ByRef, while afw is passed as the fitter's hr argument and is not changed.
            afc = 10
            nfc = 1
            mfc = 1
            afw = 180
            If (curSoil.UnfrozenWaterContent.Unfrozen_Fit_Method = SVHeat.SFCC_METHOD.COOLING_FIT) Then
                'The Cooling Fit Uses the Unfrozen Water Range Values Entered by the User (Digitized Values are NOT Used..)
                If (curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit Is Nothing) Then
                    Return False
                End If
                ' Earlier results are cleared to Double.MinValue, with Cooling_Fit set to False,
                ' before any data check. An early return therefore leaves a marked-unfitted state
                ' rather than the previous parameters.
                curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.afc = Double.MinValue
                curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.nfc = Double.MinValue
                curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.mfc = Double.MinValue
                curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.Cooling_Fit = False
                curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.Cooling_Fit_Error = Double.MinValue
                If (curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.Cooling_Data_Source = UnfrozenWaterContent.UNFROZEN_SOURCE.USER_INPUT) Then
                    If (curSoil.SoilData.frocTemperature Is Nothing OrElse curSoil.SoilData.frocUnfrozen_VWC Is Nothing) Then
                        Return False
                    End If
                    Dtemp_unfrozen.AddRange(curSoil.SoilData.frocTemperature)
                    Dtemp_unfrozen_VWC.AddRange(curSoil.SoilData.frocUnfrozen_VWC)
                    ' The point count is taken from the temperature list. Curve_Fit_Froz indexes
                    ' both lists up to this count, so frocUnfrozen_VWC must hold at least as many
                    ' entries.
                    UnfrozenTotal = Dtemp_unfrozen.Count
                ElseIf (curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.Cooling_Data_Source = UnfrozenWaterContent.UNFROZEN_SOURCE.BLACK_COOLING_PTF) Then
                    ' The digitizer fills both lists through its arguments and returns the number
                    ' of points it made. If the data source matches neither branch, UnfrozenTotal
                    ' stays 0 and the point-count check below rejects the fit.
                    UnfrozenTotal = UnfrozenFit.Digi_Unfrozen_Total(curSoil, SVHeat.SFCC_METHOD.BLACK_COOLING_PTF, Dtemp_unfrozen, Dtemp_unfrozen_VWC, ErrMessage, Iterations, ErrAFC, ErrNFC, DigiResult1, DigiResult2, DigiResult3)
                End If
            ElseIf curSoil.UnfrozenWaterContent.Unfrozen_Fit_Method = SVHeat.SFCC_METHOD.WARMING_FIT Then
                'The Warming Fit Uses the Unfrozen Water Range Values Entered by the User (Digitized Values are NOT Used..)
                If (curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit Is Nothing) Then
                    Return False
                End If
                ' Same clearing as the cooling branch, applied to the warming fields, so a failed
                ' warming fit shows MinValue parameters and a False flag.
                curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.afw = Double.MinValue
                curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.nfw = Double.MinValue
                curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.mfw = Double.MinValue
                curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.Warming_Fit = False
                curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.Warming_Fit_Error = Double.MinValue
                If (curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.Warming_Data_Source = UnfrozenWaterContent.UNFROZEN_SOURCE.USER_INPUT) Then
                    If (curSoil.SoilData.frowTemperature Is Nothing OrElse curSoil.SoilData.frowUnfrozen_VWC Is Nothing) Then
                        Return False
                    End If
                    Dtemp_unfrozen.AddRange(curSoil.SoilData.frowTemperature)
                    Dtemp_unfrozen_VWC.AddRange(curSoil.SoilData.frowUnfrozen_VWC)
                    ' As with cooling, frowUnfrozen_VWC must hold at least as many entries as
                    ' frowTemperature, since both are read up to this count.
                    UnfrozenTotal = Dtemp_unfrozen.Count
                ElseIf (curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.Warming_Data_Source = UnfrozenWaterContent.UNFROZEN_SOURCE.BLACK_WARMING_PTF) Then
                    ' A warming fit from the Black warming PTF source digitizes that warming curve.
                    UnfrozenTotal = UnfrozenFit.Digi_Unfrozen_Total(curSoil, SVHeat.SFCC_METHOD.BLACK_WARMING_PTF, Dtemp_unfrozen, Dtemp_unfrozen_VWC, ErrMessage, Iterations, ErrAFC, ErrNFC, DigiResult1, DigiResult2, DigiResult3)
                End If
            End If
            ' Three parameters need at least three points. UnfrozenTotal is still 0 when
            ' Unfrozen_Fit_Method is neither COOLING_FIT nor WARMING_FIT, which also lands in the
            ' error branch.
            If (UnfrozenTotal > 2) Then
                Dim ThetaS As Double
                ThetaS = curSoil.SoilSettings_General.satVWC
                Dim hr As Double
                hr = curSoil.UnfrozenWaterContent.Unfrozen_Parameter
                If (curSoil.UnfrozenWaterContent.Unfrozen_Fit_Method = SVHeat.SFCC_METHOD.COOLING_FIT) Then
                    If (curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit IsNot Nothing) Then
                        ' Argument order matters here. The soil's Unfrozen_Parameter goes into
                        ' Curve_Fit_Froz's pParam slot and afw into its hr slot, and both are
                        ' forwarded unchanged to the UnfrozenFit curve and derivative functions.
                        ' The value 100 caps the number of quasi-Newton iterations.
                        If (Not (Curve_Fit_Froz(100, UnfrozenTotal, Dtemp_unfrozen, Dtemp_unfrozen_VWC, ThetaS, hr, afc, nfc, mfc, afw, error_frozen, FitIterations, curSoil.SoilUnit))) Then
                            GoTo ExitWithoutEstimation
                        Else
                            curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.afc = afc
                            curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.nfc = nfc
                            curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.mfc = mfc
                            curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.Cooling_Fit = True
                            ' error_frozen is the R² of the final fit (1 minus residual over total
                            ' sum of squares), so a value nearer 1 means a closer fit.
                            curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.Cooling_Fit_Error = error_frozen
                            Return curSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.Cooling_Fit
                        End If
                    End If
                ElseIf curSoil.UnfrozenWaterContent.Unfrozen_Fit_Method = SVHeat.SFCC_METHOD.WARMING_FIT Then
                    If (curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit IsNot Nothing) Then
                        If (Not (Curve_Fit_Froz(100, UnfrozenTotal, Dtemp_unfrozen, Dtemp_unfrozen_VWC, ThetaS, hr, afc, nfc, mfc, afw, error_frozen, FitIterations, curSoil.SoilUnit))) Then
                            GoTo ExitWithoutEstimation
                        Else
                            ' The fitter always works in afc, nfc and mfc; for a warming fit those
                            ' results are stored as afw, nfw and mfw.
                            curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.afw = afc
                            curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.nfw = nfc
                            curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.mfw = mfc
                            curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.Warming_Fit = True
                            curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.Warming_Fit_Error = error_frozen
                            Return curSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.Warming_Fit
                        End If
                    End If
                End If
            Else
                ErrorMsg.Add("A minimum of 3 points are required as the basis for a fitting the unfrozen curve")
                Return False
            End If
' Reached when the fitter reports failure; the fit object keeps the cleared MinValue parameters
' and its False flag.
ExitWithoutEstimation:
            Return False
        End Function

        ''' <summary>
        ''' Black PTF estimate of the cooling and warming unfrozen water curves
        ''' (UnfrozenFit.Digi_Unfrozen_Total). Each is flagged estimated when it gives points, with
        ''' R² against the measured cooling or warming points as its error (0 without spread), as
        ''' Control_Thermal does for the Johansen prediction.
        ''' </summary>
        Public Shared Function Control_Unfrozen_Estimation(ByVal curSoil As OneSoil) As Boolean
            If curSoil Is Nothing OrElse curSoil.SoilData Is Nothing OrElse curSoil.UnfrozenWaterContent Is Nothing OrElse curSoil.UnfrozenWaterContent.Unfrozen_Black_PTF Is Nothing Then Return False
            Dim black As UnfrozenWaterBlack = curSoil.UnfrozenWaterContent.Unfrozen_Black_PTF
            Dim ErrMessage As String = "", ErrAFC As String = "", ErrNFC As String = ""
            Dim Iterations, DigiResult1, DigiResult2, DigiResult3 As Integer
            ' Runs the same scoring twice, first for the cooling curve (True) and then for the
            ' warming curve (False), choosing the PTF method and the measured lists for each pass.
            For Each cooling As Boolean In {True, False}
                Dim x As New List(Of Double), wc As New List(Of Double)
                ' New lists are made on each pass, so warming points never mix with cooling ones.
                ' n_num is the number of digitized points.
                Dim n_num As Integer = UnfrozenFit.Digi_Unfrozen_Total(curSoil, If(cooling, SVHeat.SFCC_METHOD.BLACK_COOLING_PTF, SVHeat.SFCC_METHOD.BLACK_WARMING_PTF), x, wc, ErrMessage, Iterations, ErrAFC, ErrNFC, DigiResult1, DigiResult2, DigiResult3)
                Dim x_msd As List(Of Double) = If(cooling, curSoil.SoilData.frocTemperature, curSoil.SoilData.frowTemperature)
                Dim y_msd As List(Of Double) = If(cooling, curSoil.SoilData.frocUnfrozen_VWC, curSoil.SoilData.frowUnfrozen_VWC)
                Dim sumsq1 As Double = 0
                ' SStot is computed from the measured VWC values and serves as the R² denominator
                ' below.
                Dim SStot As Double = GeneralCode.CalcSStot(y_msd, -1)
                ' The error stays 0 when the PTF gave no points, when measured data are missing or
                ' empty, or when SStot is 0. A 0 error therefore also means "not scored". Example:
                ' a squared residual of 0.02 with SStot 0.1 gives 1 − 0.2 = 0.8.
                If n_num > 0 AndAlso x_msd IsNot Nothing AndAlso y_msd IsNot Nothing AndAlso y_msd.Count > 0 AndAlso SStot > 0 Then
                    sumsq1 = 1.0 - UnfrozenFit.Squared_Residual(n_num, y_msd.Count, x, wc, x_msd, y_msd, -1) / SStot
                End If
                If cooling Then
                    black.Unfrozen_Estimated_Cooling = n_num > 0 : black.Unfrozen_Estimated_Cooling_Error = sumsq1
                Else
                    black.Unfrozen_Estimated_Warming = n_num > 0 : black.Unfrozen_Estimated_Warming_Error = sumsq1
                End If
            Next
            ' One ErrMessage variable is passed to both digitizer calls, so only what it holds
            ' after the warming pass is reported.
            If ErrMessage <> "" Then ErrorMsg.Add(ErrMessage)
            ' Only the cooling flag is returned; the warming result is visible only on the black
            ' object.
            Return black.Unfrozen_Estimated_Cooling
        End Function

        ''' <summary>
        ''' Minimizes the sum of squared differences between wc and UnfrozenFit.genu_f at each
        ''' temperature in ms, over p1, p2 and p3. It uses a quasi-Newton scheme in which G is an
        ''' approximate inverse Hessian and D the search direction, and each iteration backtracks
        ''' along D until the residual drops. p1 to p3 come in as starting values and leave as the
        ''' fit. err receives R², or 0 when Sstot is not positive, and iter receives the number of
        ''' completed iterations.
        ''' </summary>
        Public Shared Function Curve_Fit_Froz(ByVal nIterations As Integer, ByVal K As Integer, ByVal ms As List(Of Double), ByVal wc As List(Of Double), ByVal Theta_S As Double, ByVal pParam As Double, ByRef p1 As Double, ByRef p2 As Double, ByRef p3 As Double, ByVal hr As Double, ByRef err As Double, ByRef iter As Integer, ByVal UnitType As GeneralDEF.UNIT_TYPE) As Boolean
            Dim i, kk, j, icount As Integer
            Dim p1tmp, p2tmp, p3tmp As Double 'temporary variables to store a p1,p2,p3
            Dim Sstot, Ssres As Double
            Dim g1, h1, i1, h11, g111, h111, i111 As Double
            Dim dir1, dir2, dir3, cosangle As Double
            Dim ndist1, ndist2 As Double

            Dim E As Double
            ' These are Static, so G and D are shared by every call of this method. G is fully
            ' re-seeded before the first scan of each call, and D is rebuilt at the top of each
            ' scan.
            Static G(3, 3), D(3) As Double
            Dim MX, RCTNS As Double
            Dim A1 As Double

            'Minimum and Maximum parameters for p1, p2, p3
            Dim iter_no As Integer
            Dim max_p1, max_p2, max_p3, min_p1, min_p2, min_p3 As Double

            ' iter_no is the divisor that shrinks the step during backtracking; it starts at 2
            ' (halving). The limits below confine each probe: p1 to (0.001, 25,000,000), p2 to (0,
            ' 20) and p3 to (0, 100).
            iter_no = 2
            max_p1 = 25000000
            max_p2 = 20
            max_p3 = 100
            min_p1 = 0.001
            min_p2 = 0
            min_p3 = 0
            h11 = 0
            g1 = 0
            h1 = 0
            i1 = 0
            icount = 0
            ' The total sum of squares of wc, used only to turn the final residual into R².
            Sstot = GeneralCode.CalcSStot(wc, -1)

            'Explicitly convert the imperial temperatures in all calculations (else the hr will be bogus...)
            If (UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL) Then
                Dim i_voln As Integer
                For i_voln = 0 To ms.Count - 1
                    ms(i_voln) = GeneralDEF.UNITS.ConvertUnits("temperature", True, ms(i_voln))
                Next i_voln
            End If
            ' h11 holds the residual sum of squares at the current parameters; every backtracking
            ' probe must fall below it to be accepted early.
            For kk = 0 To K - 1
                h11 = h11 + (wc(kk) - UnfrozenFit.genu_f(ms(kk), pParam, Theta_S, p1, p2, p3, hr, UnitType)) ^ 2
            Next

            'define the gradients
            For kk = 0 To K - 1
                g1 = g1 + (wc(kk) - UnfrozenFit.genu_f(ms(kk), pParam, Theta_S, p1, p2, p3, hr, UnitType)) * UnfrozenFit.pa_f(ms(kk), pParam, Theta_S, p1, p2, p3, hr, UnitType) 'derivative partial of genu w/ respect to p1
                h1 = h1 + (wc(kk) - UnfrozenFit.genu_f(ms(kk), pParam, Theta_S, p1, p2, p3, hr, UnitType)) * UnfrozenFit.pn_f(ms(kk), pParam, Theta_S, p1, p2, p3, hr, UnitType) 'derivative partial of genu w/ respect to p2
                i1 = i1 + (wc(kk) - UnfrozenFit.genu_f(ms(kk), pParam, Theta_S, p1, p2, p3, hr, UnitType)) * UnfrozenFit.pm_f(ms(kk), pParam, Theta_S, p1, p2, p3, hr, UnitType) 'derivative partial of genu w/ respect to p3
            Next
            g1 = 2 * g1
            h1 = 2 * h1
            i1 = 2 * i1

            ' E, the sum of the absolute gradient components, is the gradient measure tested at
            ' CheckConvergence.
            E = Abs(g1) + Abs(h1) + Abs(i1)

            ' The first inverse Hessian is diagonal with G(i,i) = |p/(2·gradient)|, so the first
            ' step moves each parameter by half its own magnitude. Example: p1 = 10 and g1 = 4
            ' give G(0,0) = 1.25 and D(0) = −5, so a full first probe lands at p1 = 5. A zero
            ' gradient uses 1e-20 to avoid dividing by zero; the huge entry is then multiplied by
            ' that zero gradient, so that parameter does not move.
            If g1 <> 0 Then
                G(0, 0) = Abs(p1 / (2 * g1))
            Else
                G(0, 0) = Abs(p1 / (2 * 0.00000000000000000001))
            End If
            G(0, 1) = 0
            G(0, 2) = 0
            G(1, 0) = 0
            If h1 <> 0 Then
                G(1, 1) = Abs(p2 / (2 * h1))
            Else
                G(1, 1) = Abs(p2 / (2 * 0.00000000000000000001))
            End If
            G(1, 2) = 0
            G(2, 0) = 0
            G(2, 1) = 0
            If i1 <> 0 Then
                G(2, 2) = Abs(p3 / (2 * i1))
            Else
                G(2, 2) = Abs(p3 / (2 * 0.00000000000000000001))
            End If
            ' Convergence is tested before the first scan, so starting values that already meet
            ' the tolerances are returned with iter = 0.
            GoTo CheckConvergence

' Each pass through ScanControl is one quasi-Newton iteration. It finds a direction, runs a
' backtracking line search, takes the gradient at the new point, and then either updates G or
' resets it.
ScanControl:
            icount = icount + 1 'increment the iteration counter
            D(0) = -G(0, 0) * g1 - G(0, 1) * h1 - G(0, 2) * i1
            D(1) = -G(1, 0) * g1 - G(1, 1) * h1 - G(1, 2) * i1
            D(2) = -G(2, 0) * g1 - G(2, 1) * h1 - G(2, 2) * i1
            ' If D has a positive dot product with the gradient vector, it is reversed, so the
            ' direction always opposes g1, h1 and i1.
            If (D(0) * g1 + D(1) * h1 + D(2) * i1) > 0 Then
                D(0) = -D(0)
                D(1) = -D(1)
                D(2) = -D(2)
            End If
            ' MX starts at 2 so that the first division by iter_no gives the step fraction. With
            ' iter_no 2, the probes use 1, 0.5, 0.25 and so on, times D.
            MX = 2
            j = 0
            Do 'backtracking scan
                j = j + 1 'iteration counter for backtracking scan
                MX = MX / iter_no
                p1tmp = p1 + MX * D(0) 'p1 probe
                p2tmp = p2 + MX * D(1) 'p2 probe
                p3tmp = p3 + MX * D(2)  'p3 probe

                ' A probe with p1 ≤ 0 is shrunk further before it is evaluated. The shrinking
                ' stops once MX falls below 1e-10, even if p1tmp is still not positive.
                Do Until p1tmp > 0
                    MX = MX / iter_no
                    p1tmp = p1 + MX * D(0)
                    p2tmp = p2 + MX * D(1)
                    p3tmp = p3 + MX * D(2)
                    If MX < 0.0000000001 Then
                        Exit Do 'no convergence is achieved
                    End If
                Loop
                If p1 <= 0 Then
                    Exit Do
                End If
                ' A probe component outside its limits is reset to the current value, so only
                ' in-range components move. Example: p2 = 19 with a probe of 21 keeps p2 at 19,
                ' while p1 and p3 still take their new values.
                If p1tmp <= min_p1 Then
                    p1tmp = p1
                End If
                If p2tmp <= min_p2 Then
                    p2tmp = p2
                End If
                If p3tmp <= min_p3 Then
                    p3tmp = p3
                End If
                If p1tmp >= max_p1 Then
                    p1tmp = p1
                End If
                If p2tmp >= max_p2 Then
                    p2tmp = p2
                End If
                If p3tmp >= max_p3 Then
                    p3tmp = p3
                End If
                ' The residual at the probe. The scan repeats, shrinking MX each time, until this
                ' falls below h11 or 20 probes have been tried.
                Ssres = 0 'set Ssres function value to zero
                For kk = 0 To K - 1
                    Ssres = Ssres + (wc(kk) - UnfrozenFit.genu_f(ms(kk), pParam, Theta_S, p1tmp, p2tmp, p3tmp, hr, UnitType)) ^ 2 'function value 
                Next
            Loop While Ssres >= h11 And j < 20
            ' h11 and the parameters below take the last probe even when none of the 20 probes
            ' improved on the residual. j ≥ 20 then forces G to be reset further down.
            h11 = Ssres

            If (MX > 0.75) Then
                'Reinitialize correction vectors/or rescale the vectors for step 1 convergence
                D(0) = D(0) * MX
                D(1) = D(1) * MX
                D(2) = D(2) * MX
                For kk = 0 To 2
                    For i = 0 To 2
                        G(kk, i) = G(kk, i) * MX
                    Next i
                Next kk
            End If
            p1 = p1tmp
            p2 = p2tmp
            p3 = p3tmp
            g111 = 0 'set gradient function to zero
            h111 = 0 'set gradient function to zero
            i111 = 0 'set gradient function to zero

            ' This is the gradient at the new point. The old gradient stays in g1, h1 and i1 until
            ' the update below, because D and G use the difference between the two.
            For kk = 0 To K - 1
                g111 = g111 + (wc(kk) - UnfrozenFit.genu_f(ms(kk), pParam, Theta_S, p1, p2, p3, hr, UnitType)) * UnfrozenFit.pa_f(ms(kk), pParam, Theta_S, p1, p2, p3, hr, UnitType) 'derivative partials 
                h111 = h111 + (wc(kk) - UnfrozenFit.genu_f(ms(kk), pParam, Theta_S, p1, p2, p3, hr, UnitType)) * UnfrozenFit.pn_f(ms(kk), pParam, Theta_S, p1, p2, p3, hr, UnitType)
                i111 = i111 + (wc(kk) - UnfrozenFit.genu_f(ms(kk), pParam, Theta_S, p1, p2, p3, hr, UnitType)) * UnfrozenFit.pm_f(ms(kk), pParam, Theta_S, p1, p2, p3, hr, UnitType)
            Next
            g111 = 2 * g111 ' g111 is new gradient vector 
            h111 = 2 * h111 ' h111 is new gradient vector 
            i111 = 2 * i111

            'calculate the new correction vector
            D(0) = D(0) - G(0, 0) * (g111 - g1) - G(0, 1) * (h111 - h1) - G(0, 2) * (i111 - i1) 'corrections >>previous<< vector 
            D(1) = D(1) - G(1, 0) * (g111 - g1) - G(1, 1) * (h111 - h1) - G(1, 2) * (i111 - i1) 'corrections >>previous<< vector 
            D(2) = D(2) - G(2, 0) * (g111 - g1) - G(2, 1) * (h111 - h1) - G(2, 2) * (i111 - i1) 'corrections >>previous<< vector 

            'define some variables in order to calculate the angle between the previous and new correction vectors 
            dir1 = (g111 - g1)                                                                        'direction cosine 
            dir2 = (h111 - h1)                                                                         'direction cosine 
            dir3 = (i111 - i1)                                                                          'direction cosine 
            ' cosangle is the dot product of D and the gradient change. RCTNS divides it by both
            ' lengths to give the cosine of the angle between them, using 1e-20 when either length
            ' is zero.
            cosangle = D(0) * dir1 + D(1) * dir2 + D(2) * dir3    'direction cosine dotted into correction vector 
            ndist1 = Sqrt(D(0) * D(0) + D(1) * D(1) + D(2) * D(2))    'magnitude of correction vector 
            ndist2 = Sqrt(dir1 * dir1 + dir2 * dir2 + dir3 * dir3)
            ' The old gradient is replaced only now, after its difference from the new one has
            ' been used.
            g1 = g111
            h1 = h111
            i1 = i111
            E = Abs(g1) + Abs(h1) + Abs(i1)

            'Check for convergence on the direction cosine, p and theta
            If ndist1 = 0 Or ndist2 = 0 Then 'modulus of correction vector is zero 
                RCTNS = cosangle / 0.00000000000000000001
            Else
                RCTNS = cosangle / (ndist1 * ndist2)
            End If
            ' When D and the gradient change are nearly orthogonal or opposed (cosine below 1e-6),
            ' or the line search used all 20 probes, G is reset. It takes the same diagonal form
            ' as at the start, built from the new parameters and gradient.
            If RCTNS < 0.000001 Or j >= 20 Then 'criterion for algorithm's locating a minimum without determining matric potential function 

                'Need to set up the inverse approximation to the Hessian Matrix before leaving
                If g1 <> 0 Then
                    G(0, 0) = Abs(p1 / (2 * g1))
                Else
                    G(0, 0) = Abs(p1 / (2 * 0.00000000000000000001))
                End If
                G(0, 1) = 0
                G(0, 2) = 0
                G(1, 0) = 0
                If h1 <> 0 Then
                    G(1, 1) = Abs(p2 / (2 * h1))
                Else
                    G(1, 1) = Abs(p2 / (2 * 0.00000000000000000001))
                End If
                G(1, 2) = 0
                G(2, 0) = 0
                G(2, 1) = 0
                If i1 <> 0 Then
                    G(2, 2) = Abs(p3 / (2 * i1))
                Else
                    G(2, 2) = Abs(p3 / (2 * 0.00000000000000000001))
                End If
            Else 'update the inverse Hessian
                ' Otherwise G gains D·Dᵀ / cosangle, a symmetric rank-one correction; only the
                ' upper triangle is computed and then mirrored into the lower. cosangle is
                ' positive here because RCTNS ≥ 1e-6.
                G(0, 0) = G(0, 0) + D(0) * D(0) / cosangle 'G = inverse of A Hessian 
                G(1, 1) = G(1, 1) + D(1) * D(1) / cosangle 'G = inverse of A Hessian 
                G(2, 2) = G(2, 2) + D(2) * D(2) / cosangle 'G = inverse of A Hessian 
                G(0, 1) = G(0, 1) + D(0) * D(1) / cosangle 'G = inverse of A Hessian 
                G(0, 2) = G(0, 2) + D(0) * D(2) / cosangle 'G = inverse of A Hessian 
                G(1, 2) = G(1, 2) + D(1) * D(2) / cosangle 'G = inverse of A Hessian 
                G(1, 0) = G(0, 1)                                              'G = inverse of A Hessian 
                G(2, 0) = G(0, 2)
                G(2, 1) = G(1, 2)
            End If

            ' Every 25th iteration the backtracking divisor grows by 1, up to 20, so later scans
            ' shrink the step faster. At iter_no 3 the probes use 2/3, 2/9 and so on.
            If (icount Mod 25) = 0 And iter_no < 20 Then
                iter_no = iter_no + 1
            End If

            ' An interim R² every 20 iterations; it is overwritten when the search ends.
            If icount Mod 20 = 0 Then
                A1 = 1 - Ssres / Sstot
            End If
CheckConvergence:
            ' The search continues while both E and h11 exceed about 1e-4 and fewer than
            ' nIterations iterations have run. Either a small gradient or a small residual ends
            ' it.
            If E > 0.00009999999747378752 And h11 > 0.00009999999747378752 And icount < nIterations Then GoTo ScanControl
            ' Example: h11 = 0.002 and Sstot = 0.05 give err = 1 − 0.04 = 0.96.
            If Sstot > 0 Then
                A1 = 1 - h11 / Sstot
            Else
                A1 = 0
            End If
            err = A1
            iter = icount 'iteration counter
            Return True
        End Function
    End Class

    Public Class SpecificHeat

    End Class
     
    Partial Public Class ShearStrength
        ''' <summary>
        ''' Compares measured failure points with the shear strength predicted from fitted Peltatra
        ''' &amp; Xing SWCC parameters, and stores the error on ShearBox or ShearTriaxial. Any
        ''' exception is added to ErrorMsg and gives False.
        ''' </summary>
        Public Shared Function Control_Shear(ByVal aSoil As OneSoil, ByVal MethodName As GeneralDEF.FITTING_ESTIMATION_NAME) As Boolean
            ' Missing settings, slope-soil or data objects give False before any work or message.
            If aSoil Is Nothing OrElse aSoil.SoilSettings_SVFlux Is Nothing Then
                Return False
            End If
            If aSoil.aSlopeSoil Is Nothing Then
                Return False
            End If
            If (aSoil.SoilData Is Nothing) Then
                Return False
            End If
            Try
                Dim ShearUnitType As GeneralDEF.UNIT_TYPE
                ShearUnitType = aSoil.SoilUnit
                Dim LogSuctMin As Double
                Dim LogSuctMax As Double
                Dim PFitExists As Boolean = False
                Dim SPDAFn As Integer = -1
                ' Only LogSuctMax from this call is used afterwards; it is passed to genu_shear
                ' for every predicted point.
                SV5_Graph_Properties.Get_SuctionMinMax(ShearUnitType, LogSuctMin, LogSuctMax, PFitExists, SPDAFn)
                ' SHEAR_UNSAT scores direct-shear data against ShearBox, and SHEAR_TRIAXIAL scores
                ' triaxial data against ShearTriaxial. Any other method name reaches the final
                ' Return False.
                If MethodName = GeneralDEF.FITTING_ESTIMATION_NAME.SHEAR_UNSAT Then
                    If (aSoil.aSlopeSoil.ShearBox Is Nothing) Then
                        Return False
                    End If
                    If (aSoil.SoilData.directShearData Is Nothing OrElse aSoil.SoilData.directShearData.Count = 0) Then
                        Return False
                    End If

                    'We can update the fitting parameter(a,m,n) for PDAF-Peltatra & Xing 
                    If (aSoil.SoilSettings_SVFlux.swccMethod = SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing) Then
                        ' When cohesion or angle is not a valid number, nothing is reset or
                        ' computed, and the existing Shear_Predicted value is returned.
                        If (SYMENIA.SYMENIAUtilities.Validator.IsValidDouble(aSoil.aSlopeSoil.ShearBox.Shear_Effective_Angle) AndAlso SYMENIA.SYMENIAUtilities.Validator.IsValidDouble(aSoil.aSlopeSoil.ShearBox.Shear_Effective_Cohesion)) Then
                            Dim Mn As Double
                            Dim Mm As Double
                            Dim Ma As Double
                            Dim Theta_r As Double
                            Dim ThetaS As Double
                            Dim TempShearError As Double
                            Dim SLocal, TLocal, ULocal As List(Of Double)
                            ' The flag and errors are reset before the lookups. If ThetaS or the
                            ' SWCC parameters cannot be found, the method returns False with both
                            ' errors at 0.
                            aSoil.aSlopeSoil.ShearBox.Shear_Predicted = False
                            aSoil.aSlopeSoil.ShearBox.Shear_Error = 0
                            aSoil.aSlopeSoil.ShearBox.Shear_Unsat_Error = 0
                            Dim Ua As Double
                            If (GeneralCode.Get_Theta_S(aSoil, False, ThetaS)) Then
                                'Uses the fitted Peltatra & Xing parameters...
                                If (GeneralCode.Find_Param(SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, aSoil, -1, False, Ma, Mm, Mn, Theta_r)) Then
                                    Dim SBox As Dictionary(Of String, List(Of DirectShear_Experimental))
                                    ' GetShearDataSet groups the records per test, and each group
                                    ' contributes one maximum-stress record as its failure point.
                                    SBox = ShearHelper.GetShearDataSet(aSoil, False)
                                    SLocal = New List(Of Double)
                                    TLocal = New List(Of Double)
                                    ULocal = New List(Of Double)
                                    For Each BoxID In SBox
                                        If BoxID.Value IsNot Nothing AndAlso BoxID.Value.Count > 0 Then
                                            Dim SBoxMax As DirectShear_Experimental = ShearHelper.GetMaxStressRecord(BoxID.Value, False, True)
                                            If SBoxMax IsNot Nothing Then
                                                ' Each failure point is stored as three values: net
                                                ' normal stress (normal stress minus pore-air
                                                ' pressure), shear stress, and matric suction
                                                ' (pore-air minus pore-water pressure). They go into
                                                ' three parallel lists that the next loop reads at
                                                ' the same index.
                                                SLocal.Add(SBoxMax.Normal_Stress - SBoxMax.Pore_Air_Pressure)
                                                TLocal.Add(SBoxMax.Shear_Stress)
                                                ULocal.Add(SBoxMax.Pore_Air_Pressure - SBoxMax.Pore_Water_Pressure)
                                            End If
                                        End If
                                    Next
                                    ' TempShearError starts at the Double default of 0 and
                                    ' accumulates the squared difference between predicted and
                                    ' measured shear stress. Example: a prediction of 52 against a
                                    ' measured 50 adds 4.
                                    For i = 0 To SLocal.Count - 1
                                        Ua = ULocal(i)
                                        Dim NStress As Double
                                        NStress = SLocal(i)
                                        Dim TauCalc As Double
                                        TauCalc = GeneralCode.genu_shear(NStress, aSoil.aSlopeSoil.ShearBox.Shear_Effective_Cohesion, aSoil.aSlopeSoil.ShearBox.Shear_Effective_Angle, Ua, aSoil.aSlopeSoil.ShearBox.Shear_Parameter, Ma, Mm, Mn, Theta_r, LogSuctMax, aSoil.SoilSettings_SVFlux.swccMethod, ThetaS)
                                        TempShearError = TempShearError + (TauCalc - TLocal(i)) ^ 2
                                    Next
                                    aSoil.aSlopeSoil.ShearBox.Shear_Predicted = True
                                    ' The sum is stored in Shear_Unsat_Error; Shear_Error stays at
                                    ' the 0 set above.
                                    aSoil.aSlopeSoil.ShearBox.Shear_Unsat_Error = TempShearError
                                End If
                            End If
                        End If
                    Else
                        ErrorMsg.Add("Direct Shear Estimation can only support Peltatra and Xing for now")
                        Return False
                    End If
                    Return aSoil.aSlopeSoil.ShearBox.Shear_Predicted
                ElseIf (MethodName = GeneralDEF.FITTING_ESTIMATION_NAME.SHEAR_TRIAXIAL) Then
                    If (aSoil.aSlopeSoil.ShearTriaxial Is Nothing) Then
                        Return False
                    End If
                    If (aSoil.SoilData.shearTriaxialData Is Nothing OrElse aSoil.SoilData.shearTriaxialData.Count = 0) Then
                        Return False
                    End If

                    If (aSoil.SoilSettings_SVFlux.swccMethod = SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing) Then
                        Dim ai As Double 'Fitted SWCC a value
                        Dim ajj As Double 'Fitted SWCC m value
                        Dim ak As Double 'Fitted SWCC n value
                        Dim Theta_r As Double
                        Dim ThetaS As Double
                        Dim TempShearError As Double
                        Dim Ta As Double

                        ' As for direct shear, an invalid angle or cohesion skips the reset and
                        ' the computation.
                        If SYMENIA.SYMENIAUtilities.Validator.IsValidDouble(aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Effective_Angle) Then
                            If SYMENIA.SYMENIAUtilities.Validator.IsValidDouble(aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Effective_Cohesion) Then
                                Dim res As Double
                                Dim ShearSoil As OneSoil

                                ShearSoil = aSoil
                                ' Errors are reset before the lookups, so a missing ThetaS or
                                ' missing SWCC parameters leave both at 0.
                                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Error = 0
                                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Unsat_Error = 0
                                If (GeneralCode.Get_Theta_S(ShearSoil, False, ThetaS)) Then
                                    If (GeneralCode.Find_Param(SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, aSoil, -1, False, ai, ajj, ak, Theta_r)) Then
                                        Dim SBox As Dictionary(Of String, List(Of ShearTriaxial_Experimental))
                                        SBox = ShearHelper.GetTriaxialDataSet(aSoil, False)
                                        Dim SigT, SigN, SigC As Double
                                        Dim ST, TT, UT As List(Of Double)
                                        ST = New List(Of Double)
                                        TT = New List(Of Double)
                                        UT = New List(Of Double)
                                        For Each BoxID In SBox
                                            If BoxID.Value IsNot Nothing AndAlso BoxID.Value.Count > 0 Then
                                                ' GetMaxSigmaRecord picks, for each test, the record
                                                ' used as the failure state.
                                                Dim SBoxMax As ShearTriaxial_Experimental = ShearHelper.GetMaxSigmaRecord(BoxID.Value)
                                                If SBoxMax IsNot Nothing Then
                                                    ' Uses the Mohr circle at failure. SigN is the net
                                                    ' centre ((σ1+σ3)/2 − pore-air pressure) and SigC
                                                    ' the radius ((σ1−σ3)/2). SigT is the normal stress
                                                    ' where a line at the effective friction angle
                                                    ' touches the circle, and the shear stress there is
                                                    ' √(SigC² − (SigT−SigN)²) = SigC·cos φ'. Example: σ1
                                                    ' = 300, σ3 = 100, ua = 0 and φ' = 30° give SigN
                                                    ' 200, SigC 100, SigT 150 and a shear stress of
                                                    ' about 86.6.
                                                    SigN = (SBoxMax.Sigma_1 + SBoxMax.Sigma_3) / 2 - SBoxMax.Pore_Air_Pressure
                                                    SigC = (SBoxMax.Sigma_1 - SBoxMax.Sigma_3) / 2
                                                    SigT = SigN - SigC * Sin(aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Effective_Angle * PI / 180)

                                                    ST.Add(SigT)
                                                    TT.Add(Sqrt((SigC) ^ 2 - (SigT - SigN) ^ 2))
                                                    UT.Add(SBoxMax.Pore_Air_Pressure - SBoxMax.Pore_Water_Pressure)
                                                End If
                                            End If
                                        Next

                                        For i = 0 To ST.Count - 1
                                            Ta = UT(i)
                                            ' SigN is reused here as the tangent-point normal
                                            ' stress fed to genu_shear.
                                            SigN = ST(i)
                                            res = GeneralCode.genu_shear(SigN, aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Effective_Cohesion, aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Effective_Angle, Ta, aSoil.aSlopeSoil.ShearTriaxial.Shear_Parameter, ai, ajj, ak, Theta_r, LogSuctMax, aSoil.SoilSettings_SVFlux.swccMethod, ThetaS)
                                            TempShearError = TempShearError + (res - TT(i)) ^ 2
                                        Next
                                        ' The sum goes to Triaxial_Error, and Triaxial_Unsat_Error
                                        ' stays 0. This is the only path that returns True for
                                        ' triaxial data.
                                        aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Error = TempShearError
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ErrorMsg.Add("Direct Shear Estimation can only support Peltatra and Xing for now")
                        Return False
                    End If
                    ' Reached when the angle or cohesion is invalid, or when ThetaS or the SWCC
                    ' parameters are not found.
                    Return False
                End If

                Return False 'Does not fit the soil law...

            Catch ex As Exception
                ' Any exception in the body is recorded as its full text and gives False.
                ErrorMsg.Add(ex.ToString())
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Chooses the strength routine by MaterialStrengthIndex, either Mohr–Coulomb or Power
        ''' Curve 1. Any other index returns False without calling either routine.
        ''' </summary>
        Public Shared Function Shear_Strength_Fit(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing OrElse aSoil.SoilSettings_SVFlux Is Nothing Then
                Return False
            End If
            If (aSoil.aSlopeSoil Is Nothing OrElse aSoil.aSlopeSoil.MaterialStrength Is Nothing) Then
                Return False
            End If
            If (aSoil.SoilData Is Nothing) Then
                Return False
            End If
            If aSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                Control_MorhCoulomb(aSoil)
            ElseIf aSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_1 Then
                Control_Power1(aSoil)
            Else
                Return False
            End If
            ' The routine called above does not pass a result back through this method; False is
            ' returned after either call.
            Return False
        End Function
       
    End Class

End Class
End Namespace
