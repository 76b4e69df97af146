' Evaluates a soil's water characteristic curve, returning either degree of saturation or
' volumetric water content for a given suction. Instance builds a helper that snapshots the soil's
' curve method, saturated water content and suction cutoff. CalculateSaturation then dispatches to
' one CalculateSaturation_ routine per method. Most of those routines fit or read curve parameters
' from the soil on every call and normalise the result. Most CalculateVWC_ routines return the
' cached saturated water content times the matching saturation. CalculateSaturationAsList samples
' the curve into paired suction and saturation lists for graphing, and any suction below the
' cutoff counts as fully saturated throughout.
Imports SYMENIA.SVSFEModels

Namespace SVSFEModels.Materials.SVFlux
    Public Class SWCCHelper

        ''' <summary>
        ''' Soil whose settings, lab data and curve parameters are read on every evaluation, so
        ''' later edits to it reach most calculations.
        ''' </summary>
        Dim aSoil As OneSoil
        ''' <summary>
        ''' Used only for the global unit type, which the fitting and estimation-limit routines
        ''' receive.
        ''' </summary>
        Dim _svDataSource As SYMENIAFrontEndModelSource
        ''' <summary>
        ''' Snapshot taken at construction. The VWC wrappers multiply by this cached value, while
        ''' most saturation routines re-read satVWC from the soil, so the two can disagree if the
        ''' soil changes after the helper is built.
        ''' </summary>
        Dim satVWC As Double
        ''' <summary>
        ''' Suction below which every routine here reports saturation 1. It is computed once for the
        ''' method cached in swccMethod.
        ''' </summary>
        Dim minSucCutoff As Double
        ''' <summary>
        ''' Cached curve method that CalculateSaturation dispatches on. A helper built before the
        ''' soil's method changes keeps the old method.
        ''' </summary>
        Dim swccMethod As SWCC.SWCC_METHOD

        ''' <summary>
        ''' Private, so helpers are created only through Instance.
        ''' </summary>
        Private Sub New(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As OneSoil)
            swccMethod = aSoil.SoilSettings_SVFlux.swccMethod
            Me.aSoil = aSoil
            satVWC = aSoil.SoilSettings_General.satVWC
            ' swccMethod must already be assigned here, because the cutoff depends on the method.
            minSucCutoff = Get_SuctionCutoff(swccMethod, aSoil)
            _svDataSource = svDataSource
        End Sub

        ''' <summary>
        ''' Returns a new helper on every call with no caching, so each call re-snapshots the soil's
        ''' method, satVWC and cutoff.
        ''' </summary>
        Public Shared Function Instance(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As OneSoil) As SWCCHelper
            Return New SWCCHelper(svDataSource, aSoil)
        End Function

        'Suction at "no tension" is the lower limit of the calculated range, since it is a mark that LanroRen uses on the graph
        Public Function CalculateSaturationAsList(ByVal numPoints As Integer, ByVal sucList As IList(Of Double), ByVal satList As IList(Of Double)) As Boolean
            ' Both lists must be non-null. numPoints must be at least 2, because the middle band
            ' divides by numPoints - 1. sucList is appended to without clearing, so the caller
            ' should pass it empty for the two lists to stay index-aligned.
            If sucList Is Nothing Then
                Throw New ArgumentException("The argument of sucList cannot be NULL")
            ElseIf satList Is Nothing Then
                Throw New ArgumentException("The argument of satList cannot be NULL")
            Else
                Dim logSuctionMaxGraph As Double
                Dim logSuctionMinGraph As Double
                Dim logSuctionMinCalc As Double
                Dim numPointsLowSuction As Integer
                Dim numPointsHighSuction As Integer
                Dim logSuctionInc As Double
                Dim suctionGraph As Double
                Dim suctionCalc As Double
                Dim suction As Double

                ' Only satList is cleared; sucList keeps whatever it already held.
                satList.Clear()

                'Calculate the Start of Saturation
                logSuctionMaxGraph = Math.Log10(3000)

                ' First band: 100 points evenly spaced in log10 between Suction_Max and 3000. Each
                ' point's saturation comes from CalculateSaturation.
                logSuctionMinGraph = Math.Log10(SYMENIAGraphRoutines.GRAPH_PROPERTIES.Suction_Max)
                numPointsHighSuction = 100
                ' Log step between neighbouring points of the first band, so that iLoop = 99 gives
                ' exactly log10(Suction_Max) and iLoop = 0 gives log10(3000).
                logSuctionInc = (logSuctionMinGraph - logSuctionMaxGraph) / (numPointsHighSuction - 1)

                ' Counting down means the band is written from Suction_Max toward 3000. The value
                ' 3000 is added again as the first point of the next band.
                For iLoop As Integer = numPointsHighSuction - 1 To 0 Step -1
                    suctionGraph = Math.Pow(10, (logSuctionMaxGraph + logSuctionInc * iLoop))
                    sucList.Add(suctionGraph)
                    satList.Add(CalculateSaturation(suctionGraph))
                Next

                'Minimum is the suction at no tension
                logSuctionMinCalc = Math.Log10(minSucCutoff)

                ' Middle band: numPoints points from 3000 down to minSucCutoff, evenly spaced in
                ' log10. Example: numPoints = 3 and minSucCutoff = 0.3 give logs 3.477, 1.477 and
                ' -0.523, which are suctions 3000, 30 and 0.3.
                logSuctionInc = (logSuctionMaxGraph - logSuctionMinCalc) / (numPoints - 1)

                ' At iLoop = numPoints - 1 the exponent is log10(3000); at iLoop = 0 it is
                ' log10(minSucCutoff). minSucCutoff must be positive for the log to be finite.
                For iLoop As Integer = numPoints - 1 To 0 Step -1
                    suctionCalc = Math.Pow(10, logSuctionMinCalc + logSuctionInc * iLoop)
                    satList.Add(CalculateSaturation(suctionCalc))
                    sucList.Add(suctionCalc)
                Next

                numPointsLowSuction = 100
                suction = SYMENIAGraphRoutines.GRAPH_PROPERTIES.Suction_negMin
                ' Third band: 100 negative suctions, log-spaced in magnitude from minSucCutoff out
                ' to the absolute value of Suction_negMin. This needs Suction_negMin to be
                ' negative.
                logSuctionInc = (Math.Log10(-suction) - Math.Log10(minSucCutoff)) / (numPointsLowSuction - 1)

                For iLoop As Integer = 0 To numPointsLowSuction - 1
                    ' iLoop = 0 gives -minSucCutoff and iLoop = 99 gives Suction_negMin.
                    ' Saturation is written as 1 directly, without calling CalculateSaturation.
                    suction = -Math.Pow(10, Math.Log10(minSucCutoff) + logSuctionInc * iLoop)
                    sucList.Add(suction)
                    satList.Add(1)
                Next

                ' Once both null checks pass, the result is always True; failures inside
                ' CalculateSaturation surface as exceptions instead.
                Return True
            End If
        End Function


        ''' <summary>
        ''' Central entry point. Below the cutoff it answers 1 without calling any method routine;
        ''' otherwise it delegates to the routine for the cached swccMethod.
        ''' </summary>
        Public Function CalculateSaturation(ByVal suction As Double) As Double
            ' Because this test comes first, the per-method routines' own cutoff checks never fire
            ' when they are reached through here.
            If suction < minSucCutoff Then
                CalculateSaturation = 1
            ElseIf swccMethod = SWCC.SWCC_METHOD.None Then
                CalculateSaturation = CalculateSaturation_SWCCNone(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.LaboratoryData Then
                CalculateSaturation = CalculateSaturation_SWCCData(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.PeltatraAndXing Then
                CalculateSaturation = CalculateSaturation_SWCCFred(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.vanGenuchtenAndMualem Then
                CalculateSaturation = CalculateSaturation_SWCCVGM(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.vanGenuchten Then
                CalculateSaturation = CalculateSaturation_SWCCVG(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.Gardner Then
                CalculateSaturation = CalculateSaturation_SWCCG(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.BrooksAndCorey Then
                CalculateSaturation = CalculateSaturation_SWCCBC(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.Peltatra2PointMethod Then
                CalculateSaturation = CalculateSaturation_SWCCF2P(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.PeltatraBimodal Then
                CalculateSaturation = CalculateSaturation_SWCCFB(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.GitiranaAndPeltatra Then
                CalculateSaturation = CalculateSaturation_SWCCGF(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.Constant_FEHM Then
                CalculateSaturation = CalculateSaturation_ConstantFEHM(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.Linear_FEHM Then
                CalculateSaturation = CalculateSaturation_LinearFEHM(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.LinearMinRlp_FEHM Then
                CalculateSaturation = CalculateSaturation_LinearMinRlpFEHM(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.Corey_FEHM Then
                CalculateSaturation = CalculateSaturation_CoreyFEHM(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.vanGenuchten_FEHM Then
                CalculateSaturation = CalculateSaturation_vanGenuchten_FEHM(suction)
            ElseIf swccMethod = SWCC.SWCC_METHOD.vanGenuchtenBimodal_FEHM Then
                CalculateSaturation = CalculateSaturation_vanGenuchtenBimodal(suction)
            End If
            ' A method value not matched above leaves the return variable at its default, so the
            ' result is 0.
            Return CalculateSaturation
        End Function

        ''' <summary>
        ''' Linear water content falling with suction at slope mv. This function has no cutoff guard
        ''' of its own, so a suction below the cutoff gives a value above satVWC.
        ''' </summary>
        Public Function CalculateVWC_SWCCNone(ByVal suction As Double) As Double
            ' Suctions past the graph maximum are clamped, so the line is never extended beyond
            ' Suction_Max.
            If suction > SYMENIAGraphRoutines.GRAPH_PROPERTIES.Suction_Max Then
                suction = SYMENIAGraphRoutines.GRAPH_PROPERTIES.Suction_Max
            End If
            ' The cutoff is recomputed for the None method rather than taken from the cached
            ' field, so it stays correct even when the helper was built for another method.
            Dim minSucCutoffVal As Double = Get_SuctionCutoff(SWCC.SWCC_METHOD.None, aSoil)
            ' Equals satVWC at the cutoff. Example: mv = 0.001, cutoff = 1, satVWC = 0.4 and
            ' suction = 101 give 0.001 * (-100) + 0.4 = 0.3.
            CalculateVWC_SWCCNone = aSoil.SoilSettings_SVFlux.mv * (-suction + minSucCutoffVal) + aSoil.SoilSettings_General.satVWC
            ' Floors the result at 0.0001, so a steep mv or a large suction never yields zero or a
            ' negative value.
            If CalculateVWC_SWCCNone < 0.0001 Then
                'set a minimum value so that SF graphing doesn't get an error for log scale
                CalculateVWC_SWCCNone = 0.0001
            End If
        End Function

        Public Function CalculateSaturation_SWCCNone(ByVal suction As Double) As Double
            ' Divides by the soil's current satVWC rather than the cached field, so satVWC must be
            ' nonzero.
            CalculateSaturation_SWCCNone = CalculateVWC_SWCCNone(suction) / aSoil.SoilSettings_General.satVWC
        End Function

        Public Function CalculateSaturation_SWCCData(ByVal suction As Double) As Double
            ' Normalises the interpolated lab water content by the soil's current satVWC.
            CalculateSaturation_SWCCData = CalculateVWC_SWCCData(suction) / aSoil.SoilSettings_General.satVWC
        End Function

        ''' <summary>
        ''' Piecewise-linear interpolation through the user's lab points, which are assumed to be
        ''' sorted by ascending suction. Below the first point it returns the first water content,
        ''' and past the last point it returns the last one.
        ''' </summary>
        Public Function CalculateVWC_SWCCData(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateVWC_SWCCData = satVWC
            Else
                Dim xList As New List(Of Double)
                Dim yList As New List(Of Double)
                ' The lab data is copied into fresh lists on every call.
                CalculateVWC_LabDataAsList(xList, yList)
                ' Example: suctions [1, 10, 100] with water contents [0.4, 0.3, 0.1] and suction
                ' 55. The first pair does not match; the second gives 0.3 + (0.1 - 0.3) / 90 * 45
                ' = 0.2. With fewer than two points the loop never runs and the result is 0.
                For iLoop As Integer = 0 To xList.Count - 2
                    Dim xi As Double = xList(iLoop)
                    Dim xj As Double = xList(iLoop + 1)
                    Dim yi As Double = yList(iLoop)
                    Dim yj As Double = yList(iLoop + 1)
                    ' A suction exactly on a lab point falls here on the following pass, returning
                    ' that point's stored value.
                    If suction <= xi Then
                        CalculateVWC_SWCCData = yi
                        Exit For
                    ElseIf suction > xi AndAlso suction < xj Then
                        CalculateVWC_SWCCData = yi + (yj - yi) / (xj - xi) * (suction - xi)
                        Exit For
                    ElseIf iLoop = xList.Count - 2 Then
                        CalculateVWC_SWCCData = yj
                        Exit For
                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' Appends the soil's lab suctions to xList and its lab water contents to yList, in stored
        ''' order. Neither list is cleared, so callers pass empty lists.
        ''' </summary>
        Public Sub CalculateVWC_LabDataAsList(ByVal xList As IList(Of Double), ByVal yList As IList(Of Double))
            Dim uLimitVWC As Double
            Dim lLimitVWC As Double
            Dim lVWC As Double
            Dim limitsValid As Boolean

            Dim xValVG As List(Of Double)
            Dim uValVG As List(Of Double)

            xValVG = New List(Of Double)(aSoil.SoilData.VoledUserSuction) 'make a copy
            uValVG = New List(Of Double)(aSoil.SoilData.VoledWater_Content) 'make a copy

            'Get the lower and upper VWC estimation limits
            GeneralCode.Get_FitEstimationLimits(SWCC.SWCC_METHOD.LaboratoryData, _svDataSource.GlobalModelSettings.UnitType, aSoil, lVWC, uLimitVWC, lLimitVWC, limitsValid)

            For Each xVal_idx As Double In xValVG
                xList.Add(xVal_idx)
            Next
            For Each Val_idx As Double In uValVG
                yList.Add(Val_idx)
            Next
        End Sub


        ''' <summary>
        ''' Cutoff guard, then the cached satVWC times the normalised saturation. The later
        ''' CalculateVWC_ routines follow the same shape.
        ''' </summary>
        Public Function CalculateVWC_SWCCFred(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateVWC_SWCCFred = satVWC
            Else
                CalculateVWC_SWCCFred = satVWC * CalculateSaturation_SWCCFred(suction)
            End If
        End Function

        ''' <summary>
        ''' Saturation is the Peltatra and Xing curve at suction divided by the same curve evaluated
        ''' at lVWC, so the result is exactly 1 where suction equals lVWC. An invalid satVWC and a
        ''' failed Find_Param both throw SVMaterialException with the same satVWC message.
        ''' </summary>
        Public Function CalculateSaturation_SWCCFred(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateSaturation_SWCCFred = 1
            Else
                Dim lLimitVWC As Double
                Dim vwc_calced As Double
                Dim a_calc As Double, n_calc As Double, m_calc As Double, R_calc As Double
                Dim sat_term As Double

                Dim higherLimitVWC_Calc As Double
                Dim lVWC As Double
                Dim limitsValid As Boolean
                ' The unit type is read on each call, so changes to the global settings apply
                ' right away.
                Dim unitType As GeneralDEF.UNIT_TYPE = _svDataSource.GlobalModelSettings.UnitType

                'Check that satVWC has been defined
                If aSoil.SoilSettings_General.IssatVWCValid() Then
                    ' All four curve parameters come from the fit; the fourth fills the residual
                    ' slot of genu_vwc.
                    If Find_Param(SWCC.SWCC_METHOD.PeltatraAndXing, aSoil, -1, True, a_calc, n_calc, m_calc, R_calc) Then
                        sat_term = aSoil.SoilSettings_General.satVWC
                        Get_FitEstimationLimits(SWCC.SWCC_METHOD.PeltatraAndXing, unitType, aSoil, lVWC, higherLimitVWC_Calc, lLimitVWC, limitsValid)
                        ' The denominator uses the same parameters and upper limit as the
                        ' numerator, so only the curve's shape relative to its value at lVWC
                        ' affects the result.
                        vwc_calced = genu_vwc(lVWC, a_calc, n_calc, m_calc, R_calc, higherLimitVWC_Calc, SWCC.SWCC_METHOD.PeltatraAndXing, sat_term)
                        CalculateSaturation_SWCCFred = genu_vwc(suction, a_calc, n_calc, m_calc, R_calc, higherLimitVWC_Calc, SWCC.SWCC_METHOD.PeltatraAndXing, sat_term) / vwc_calced
                        Exit Function
                    End If
                End If

                ' Reached when satVWC is invalid or the parameter fit fails.
                Throw New SVMaterialException(GlobalSettings.Language.Translate("ASaturatedVolumetricWaterContentMustFirstBeCalculatedForMaterial{param1}", aSoil.SoilName, , , , ))
            End If
        End Function

        Public Function CalculateVWC_SWCCVG(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateVWC_SWCCVG = satVWC
            Else
                CalculateVWC_SWCCVG = satVWC * CalculateSaturation_SWCCVG(suction)
            End If
        End Function

        ''' <summary>
        ''' Same normalisation as the Peltatra and Xing case, but the residual comes from
        ''' Get_ResidualVWC rather than Find_Param. Failure of any of the three checks throws.
        ''' </summary>
        Public Function CalculateSaturation_SWCCVG(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateSaturation_SWCCVG = 1
            Else
                Dim lLimitVWC As Double
                Dim vwc_calced As Double
                Dim a_calc As Double, n_calc As Double, m_calc As Double, R_calc As Double, sat_VWC As Double
                Dim higherLimitVWC_Calc As Double
                Dim lVWC As Double
                Dim limitsValid As Boolean
                Dim unitType As GeneralDEF.UNIT_TYPE = _svDataSource.GlobalModelSettings.UnitType

                'Check that satVWC has been defined
                If aSoil.SoilSettings_General.IssatVWCValid() Then
                    If Find_Param(SWCC.SWCC_METHOD.vanGenuchten, aSoil, -1, True, a_calc, n_calc, m_calc) Then
                        ' The fit supplies only a, n and m. The residual water content is read
                        ' separately and passed in the residual slot of genu_vwc.
                        If Get_ResidualVWC(SWCC.SWCC_METHOD.vanGenuchten, aSoil, True, -1, True, R_calc) Then
                            sat_VWC = aSoil.SoilSettings_General.satVWC
                            Get_FitEstimationLimits(SWCC.SWCC_METHOD.vanGenuchten, unitType, aSoil, lVWC, higherLimitVWC_Calc, lLimitVWC, limitsValid)
                            vwc_calced = genu_vwc(lVWC, a_calc, n_calc, m_calc, R_calc, higherLimitVWC_Calc, SWCC.SWCC_METHOD.vanGenuchten, sat_VWC)
                            CalculateSaturation_SWCCVG = genu_vwc(suction, a_calc, n_calc, m_calc, R_calc, higherLimitVWC_Calc, SWCC.SWCC_METHOD.vanGenuchten, sat_VWC) / vwc_calced
                            Exit Function
                        End If
                    End If
                End If
                Throw New SVMaterialException(GlobalSettings.Language.Translate("ASaturatedVolumetricWaterContentMustFirstBeCalculatedForMaterial{param1}", aSoil.SoilName, , , , ))
            End If
        End Function

        Public Function CalculateVWC_SWCCVGM(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateVWC_SWCCVGM = satVWC
            Else
                CalculateVWC_SWCCVGM = satVWC * CalculateSaturation_SWCCVGM(suction)
            End If
        End Function

        ''' <summary>
        ''' Same normalised-curve pattern, but the fit returns only a and n. The value from
        ''' Get_ResidualVWC is stored in m_calc, and 0.0 goes into the residual slot of genu_vwc.
        ''' Any failed check throws.
        ''' </summary>
        Public Function CalculateSaturation_SWCCVGM(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateSaturation_SWCCVGM = 1
            Else
                Dim lLimitVWC As Double
                Dim vwc_calced As Double
                Dim a_calc As Double, n_calc As Double, m_calc As Double, sat_VWC As Double
                Dim higherLimitVWC_Calc As Double
                Dim lVWC As Double
                Dim limitsValid As Boolean
                Dim unitType As GeneralDEF.UNIT_TYPE = _svDataSource.GlobalModelSettings.UnitType

                'Check that satVWC has been defined
                If aSoil.SoilSettings_General.IssatVWCValid() Then
                    If Find_Param(SWCC.SWCC_METHOD.vanGenuchtenAndMualem, aSoil, -1, True, a_calc, n_calc) Then
                        If Get_ResidualVWC(SWCC.SWCC_METHOD.vanGenuchtenAndMualem, aSoil, True, -1, True, m_calc) Then
                            sat_VWC = aSoil.SoilSettings_General.satVWC
                            Get_FitEstimationLimits(SWCC.SWCC_METHOD.vanGenuchtenAndMualem, unitType, aSoil, lVWC, higherLimitVWC_Calc, lLimitVWC, limitsValid)
                            ' Both genu_vwc calls pass m_calc in the third parameter slot and 0.0
                            ' in the fourth, matching how the values were gathered above.
                            vwc_calced = genu_vwc(lVWC, a_calc, n_calc, m_calc, 0.0, higherLimitVWC_Calc, SWCC.SWCC_METHOD.vanGenuchtenAndMualem, sat_VWC)
                            CalculateSaturation_SWCCVGM = genu_vwc(suction, a_calc, n_calc, m_calc, 0.0, higherLimitVWC_Calc, SWCC.SWCC_METHOD.vanGenuchtenAndMualem, sat_VWC) / vwc_calced
                            Exit Function
                        End If
                    End If
                End If
                Throw New SVMaterialException(GlobalSettings.Language.Translate("ASaturatedVolumetricWaterContentMustFirstBeCalculatedForMaterial{param1}", aSoil.SoilName, , , , ))
            End If

        End Function

        Public Function CalculateVWC_SWCCG(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateVWC_SWCCG = satVWC
            Else
                CalculateVWC_SWCCG = satVWC * CalculateSaturation_SWCCG(suction)
            End If
        End Function

        ''' <summary>
        ''' Mirrors the van Genuchten and Mualem routine: a and n come from the fit, Get_ResidualVWC
        ''' fills m_calc, and 0.0 is passed as the residual.
        ''' </summary>
        Public Function CalculateSaturation_SWCCG(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateSaturation_SWCCG = 1
            Else
                Dim lLimitVWC As Double
                Dim vwc_calced As Double
                Dim a_calc As Double, n_calc As Double, m_calc As Double, sat_VWC As Double
                Dim higherLimitVWC_Calc As Double
                Dim lVWC As Double
                Dim limitsValid As Boolean
                Dim unitType As GeneralDEF.UNIT_TYPE = _svDataSource.GlobalModelSettings.UnitType

                'Check that satVWC has been defined
                If aSoil.SoilSettings_General.IssatVWCValid() Then
                    If Find_Param(SWCC.SWCC_METHOD.Gardner, aSoil, -1, True, a_calc, n_calc) Then
                        If Get_ResidualVWC(SWCC.SWCC_METHOD.Gardner, aSoil, True, -1, True, m_calc) Then
                            sat_VWC = aSoil.SoilSettings_General.satVWC
                            Get_FitEstimationLimits(SWCC.SWCC_METHOD.Gardner, unitType, aSoil, lVWC, higherLimitVWC_Calc, lLimitVWC, limitsValid)
                            vwc_calced = genu_vwc(lVWC, a_calc, n_calc, m_calc, 0.0, higherLimitVWC_Calc, SWCC.SWCC_METHOD.Gardner, sat_VWC)
                            CalculateSaturation_SWCCG = genu_vwc(suction, a_calc, n_calc, m_calc, 0.0, higherLimitVWC_Calc, SWCC.SWCC_METHOD.Gardner, sat_VWC) / vwc_calced
                            Exit Function
                        End If
                    End If
                End If
                Throw New SVMaterialException(GlobalSettings.Language.Translate("ASaturatedVolumetricWaterContentMustFirstBeCalculatedForMaterial{param1}", aSoil.SoilName, , , , ))
            End If
        End Function

        Public Function CalculateVWC_SWCCBC(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateVWC_SWCCBC = satVWC
            Else
                CalculateVWC_SWCCBC = satVWC * CalculateSaturation_SWCCBC(suction)
            End If
        End Function

        ''' <summary>
        ''' Same parameter layout as the Gardner routine, evaluated with the Brooks and Corey method
        ''' in genu_vwc.
        ''' </summary>
        Public Function CalculateSaturation_SWCCBC(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateSaturation_SWCCBC = 1
            Else
                Dim lLimitVWC As Double
                Dim vwc_calced As Double
                Dim a_calc As Double, n_calc As Double, m_calc As Double, sat_VWC As Double
                Dim higherLimitVWC_Calc As Double
                Dim lVWC As Double
                Dim limitsValid As Boolean
                Dim unitType As GeneralDEF.UNIT_TYPE = _svDataSource.GlobalModelSettings.UnitType

                'Check that satVWC has been defined
                If aSoil.SoilSettings_General.IssatVWCValid() Then
                    If Find_Param(SWCC.SWCC_METHOD.BrooksAndCorey, aSoil, -1, True, a_calc, n_calc) Then
                        If Get_ResidualVWC(SWCC.SWCC_METHOD.BrooksAndCorey, aSoil, True, -1, True, m_calc) Then
                            sat_VWC = aSoil.SoilSettings_General.satVWC
                            Get_FitEstimationLimits(SWCC.SWCC_METHOD.BrooksAndCorey, unitType, aSoil, lVWC, higherLimitVWC_Calc, lLimitVWC, limitsValid)
                            vwc_calced = genu_vwc(lVWC, a_calc, n_calc, m_calc, 0.0, higherLimitVWC_Calc, SWCC.SWCC_METHOD.BrooksAndCorey, sat_VWC)
                            CalculateSaturation_SWCCBC = genu_vwc(suction, a_calc, n_calc, m_calc, 0.0, higherLimitVWC_Calc, SWCC.SWCC_METHOD.BrooksAndCorey, sat_VWC) / vwc_calced
                            Exit Function
                        End If
                    End If
                End If
                Throw New SVMaterialException(GlobalSettings.Language.Translate("ASaturatedVolumetricWaterContentMustFirstBeCalculatedForMaterial{param1}", aSoil.SoilName, , , , ))
            End If
        End Function

        Public Function CalculateVWC_SWCCF2P(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateVWC_SWCCF2P = satVWC
            Else
                CalculateVWC_SWCCF2P = satVWC * CalculateSaturation_SWCCF2P(suction)
            End If
        End Function

        ''' <summary>
        ''' Three straight segments in water content against log10 suction: from the cutoff to the
        ''' air-entry point, on to the residual point, then down to zero at higherLimitVWC_Calc. The
        ''' result is divided by satVWC.
        ''' </summary>
        Public Function CalculateSaturation_SWCCF2P(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateSaturation_SWCCF2P = 1
            Else
                Dim lowerLimitVWC_Calc As Double
                Dim suctionAEV As Double, satAEV As Double, satResidual As Double, suctionResidual As Double
                Dim sat_VWC As Double

                Dim higherLimitVWC_Calc As Double
                Dim lVWC As Double
                Dim limitsValid As Boolean

                Dim suctionCutoff As Double
                Dim unitType As GeneralDEF.UNIT_TYPE = _svDataSource.GlobalModelSettings.UnitType

                'Check that satVWC has been defined
                If aSoil.SoilSettings_General.IssatVWCValid() Then
                    If Find_Param(SWCC.SWCC_METHOD.Peltatra2PointMethod, aSoil, -1, True, suctionAEV, satAEV, satResidual, suctionResidual) Then
                        ' Both suctions must be positive because their log10 is taken below;
                        ' otherwise control falls through to the exception.
                        If suctionAEV > 0 AndAlso suctionResidual > 0 Then
                            sat_VWC = aSoil.SoilSettings_General.satVWC
                            ' The cutoff is recomputed for this method and anchors the first
                            ' segment at saturation 1.
                            suctionCutoff = Get_SuctionCutoff(SWCC.SWCC_METHOD.Peltatra2PointMethod, aSoil)
                            Get_FitEstimationLimits(SWCC.SWCC_METHOD.Peltatra2PointMethod, unitType, aSoil, lVWC, higherLimitVWC_Calc, lowerLimitVWC_Calc, limitsValid)

                            ' Each R value is a slope in water content per decade of suction,
                            ' fixed so that consecutive segments meet at their shared points.
                            Dim R_C_AEV As Double
                            Dim R_AEV_Res As Double
                            Dim R_Res_EOR As Double
                            ' Example: satVWC = 0.4, satAEV = 0.9, cutoff = 1 and suctionAEV = 10
                            ' give (0.36 - 0.4) / (1 - 0) = -0.04, so suction 10 yields (0.4 -
                            ' 0.04) / 0.4 = 0.9.
                            R_C_AEV = (aSoil.SoilSettings_General.satVWC * satAEV - aSoil.SoilSettings_General.satVWC) / (Math.Log10(suctionAEV) - Math.Log10(suctionCutoff))
                            ' Continuing the example with satResidual = 0.2 and suctionResidual =
                            ' 1000 gives (0.08 - 0.36) / 2 = -0.14, so suction 1000 yields 0.08 /
                            ' 0.4 = 0.2.
                            R_AEV_Res = (aSoil.SoilSettings_General.satVWC * satResidual - aSoil.SoilSettings_General.satVWC * satAEV) / (Math.Log10(suctionResidual) - Math.Log10(suctionAEV))
                            ' higherLimitVWC_Calc is treated as a suction here. With 1e6 the slope
                            ' is -0.08 / 3, so saturation reaches 0 exactly at that suction.
                            R_Res_EOR = -aSoil.SoilSettings_General.satVWC * satResidual / (Math.Log10(higherLimitVWC_Calc) - Math.Log10(suctionResidual))

                            'The calcs are done in saturation
                            If suction < aSoil.SeepSoilF2PM.AEV Then
                                ' Segment choice compares against the soil's stored AEV and
                                ' ResidualSuction, while the slopes above use the fitted
                                ' suctionAEV and suctionResidual.
                                CalculateSaturation_SWCCF2P = (sat_VWC + R_C_AEV * Math.Log10(suction / suctionCutoff)) / sat_VWC
                            ElseIf suction < aSoil.SeepSoilF2PM.ResidualSuction Then
                                CalculateSaturation_SWCCF2P = (sat_VWC * satAEV + R_AEV_Res * (Math.Log10(suction / suctionAEV))) / sat_VWC
                            Else
                                CalculateSaturation_SWCCF2P = (sat_VWC * satResidual + R_Res_EOR * (Math.Log10(suction / suctionResidual))) / sat_VWC
                            End If
                            Exit Function
                        End If
                    End If
                End If
                Throw New SVMaterialException(GlobalSettings.Language.Translate("ASaturatedVolumetricWaterContentMustFirstBeCalculatedForMaterial{param1}", aSoil.SoilName, , , , ))
            End If
        End Function

        Public Function CalculateVWC_SWCCFB(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateVWC_SWCCFB = satVWC
            Else
                CalculateVWC_SWCCFB = satVWC * CalculateSaturation_SWCCFB(suction)
            End If
        End Function


        ''' <summary>
        ''' Bimodal curve: SWCC_Bi evaluates the fitted dual-mode curve at the suction, and the
        ''' result is divided by genu_vwc at lVWC. If satVWC is invalid or the fit fails, no
        ''' exception is raised and the function returns 0, the default of its return variable.
        ''' </summary>
        Public Function CalculateSaturation_SWCCFB(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateSaturation_SWCCFB = 1
            Else
                Dim d_a As Double, d_n As Double, d_m As Double, w_a As Double, w_n As Double, w_m As Double, weight As Double, theta_s As Double
                Dim Sat_VWC As Double

                Dim lowerLimitVWC_Calc As Double
                Dim higherLimitVWC_Calc As Double
                Dim vwc_calced As Double

                Dim sat_term As Double

                Dim lVWC As Double
                Dim limitsValid As Boolean
                Dim unitType As GeneralDEF.UNIT_TYPE = _svDataSource.GlobalModelSettings.UnitType

                'Check that satVWC has been defined
                If aSoil.SoilSettings_General.IssatVWCValid() Then
                    ' The fit returns two sets of a, n and m, a weight and theta_s. theta_s is
                    ' then passed as the residual argument of genu_vwc for the denominator.
                    If Find_Param(SWCC.SWCC_METHOD.PeltatraBimodal, aSoil, -1, True, d_a, d_n, d_m, w_a, w_n, w_m, weight, theta_s) Then
                        Sat_VWC = aSoil.SoilSettings_General.satVWC
                        Get_FitEstimationLimits(SWCC.SWCC_METHOD.PeltatraBimodal, unitType, aSoil, lVWC, higherLimitVWC_Calc, lowerLimitVWC_Calc, limitsValid)
                        sat_term = aSoil.SoilSettings_General.satVWC

                        vwc_calced = genu_vwc(lVWC, d_a, d_n, d_m, theta_s, higherLimitVWC_Calc, SWCC.SWCC_METHOD.PeltatraBimodal, sat_term)
                        ' The numerator uses sat_term, the soil's current satVWC, and the global
                        ' unit type, alongside both parameter sets.
                        CalculateSaturation_SWCCFB = SWCC_Bi(suction, sat_term, weight, d_a, d_n, d_m, w_a, w_n, w_m, theta_s, unitType) / vwc_calced
                    End If
                End If
            End If
        End Function


        Public Function CalculateVWC_SWCCGF(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateVWC_SWCCGF = satVWC
            Else
                CalculateVWC_SWCCGF = satVWC * CalculateSaturation_SWCCGF(suction)
            End If
        End Function

        ''' <summary>
        ''' Same normalisation as the Peltatra and Xing routine with four fitted parameters. If
        ''' satVWC is invalid or the fit fails, no exception is raised and the result is 0.
        ''' </summary>
        Public Function CalculateSaturation_SWCCGF(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateSaturation_SWCCGF = 1
            Else
                Dim a_calc As Double, n_calc As Double, m_calc As Double, R_calc As Double, sat_VWC As Double
                Dim lLimitVWC As Double
                Dim vwc_calced As Double

                Dim higherLimitVWC_Calc As Double
                Dim lVWC As Double
                Dim limitsValid As Boolean
                Dim unitType As GeneralDEF.UNIT_TYPE = _svDataSource.GlobalModelSettings.UnitType

                'Check that satVWC has been defined
                If aSoil.SoilSettings_General.IssatVWCValid() Then
                    If Find_Param(SWCC.SWCC_METHOD.GitiranaAndPeltatra, aSoil, -1, True, a_calc, n_calc, m_calc, R_calc) Then
                        sat_VWC = aSoil.SoilSettings_General.satVWC
                        Get_FitEstimationLimits(SWCC.SWCC_METHOD.GitiranaAndPeltatra, unitType, aSoil, lVWC, higherLimitVWC_Calc, lLimitVWC, limitsValid)
                        vwc_calced = genu_vwc(lVWC, a_calc, n_calc, m_calc, R_calc, higherLimitVWC_Calc, SWCC.SWCC_METHOD.GitiranaAndPeltatra, sat_VWC)
                        CalculateSaturation_SWCCGF = genu_vwc(suction, a_calc, n_calc, m_calc, R_calc, higherLimitVWC_Calc, SWCC.SWCC_METHOD.GitiranaAndPeltatra, sat_VWC) / vwc_calced
                    End If
                End If
            End If
        End Function

        Public Function CalculateVWC_ConstantFEHM(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateVWC_ConstantFEHM = satVWC
            Else
                CalculateVWC_ConstantFEHM = satVWC * CalculateSaturation_ConstantFEHM(suction)
            End If
        End Function

        ''' <summary>
        ''' Saturation falls linearly with suction and is clamped to the range 0 to 1. Of the
        ''' parameters from Get_ConstantFEHM, only vgSucPpa shapes the curve.
        ''' </summary>
        Public Function CalculateSaturation_ConstantFEHM(ByVal suction As Double) As Double
            Dim Sat_VWC As Double, Res_Liq_Sat As Double, Res_Vap_Sat As Double, vgSucPpa As Double
            If suction < minSucCutoff Then
                CalculateSaturation_ConstantFEHM = 1
            ElseIf aSoil.SoilSettings_General.IssatVWCValid() AndAlso Get_ConstantFEHM(aSoil, False, 0, True, Sat_VWC, Res_Liq_Sat, vgSucPpa, Res_Vap_Sat) Then
                ' This local shadows the field and holds the cutoff recomputed for Constant_FEHM.
                Dim minSucCutoff As Double = Get_SuctionCutoff(SWCC.SWCC_METHOD.Constant_FEHM, aSoil)

                Dim Sat_sat As Double = 1.0

                ' Reaches zero at suction = vgSucPpa - cutoff. Example: vgSucPpa = 1001 and cutoff
                ' = 1 give a denominator of 1000, so suction 250 gives 0.75.
                Dim Sat_Calc As Double = Sat_sat * (1 - suction / (vgSucPpa - minSucCutoff))   'This is an approximation to the linearization of Sr vs log psuc for pres less than 100 Pa (-1e6 suct)
                CalculateSaturation_ConstantFEHM = Math.Min(1, Math.Max(0, Sat_Calc))
            Else
                Throw New SVMaterialException(GlobalSettings.Language.Translate("ASaturatedVolumetricWaterContentMustFirstBeCalculatedForMaterial{param1}", aSoil.SoilName, , , , ))
            End If

        End Function

        Public Function CalculateVWC_LinearFEHM(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateVWC_LinearFEHM = satVWC
            Else
                CalculateVWC_LinearFEHM = satVWC * CalculateSaturation_LinearFEHM(suction)
            End If
        End Function

        ''' <summary>
        ''' Same line as the constant routine, shifted up by the Sat_VWC returned from
        ''' Get_LinearFEHM, then clamped to the range 0 to 1.
        ''' </summary>
        Public Function CalculateSaturation_LinearFEHM(ByVal suction As Double) As Double
            Dim Sat_VWC As Double, Res_Liq_Sat As Double, Res_Vap_Sat As Double, vgSucPpa As Double
            If suction < minSucCutoff Then
                CalculateSaturation_LinearFEHM = 1
            ElseIf aSoil.SoilSettings_General.IssatVWCValid() AndAlso Get_LinearFEHM(aSoil, False, 0, True, Sat_VWC, Res_Liq_Sat, vgSucPpa, Res_Vap_Sat) Then
                Dim minSucCutoff As Double = Get_SuctionCutoff(SWCC.SWCC_METHOD.Linear_FEHM, aSoil)

                Dim Sat_sat As Double = 1.0
                ' Example: Sat_VWC = 0.1 with the same denominator of 1000 and suction 250 gives
                ' 0.1 + 0.75 = 0.85. Any sum above 1 is clamped to 1.
                Dim Sat_Calc As Double = Sat_VWC + Sat_sat * (1 - suction / (vgSucPpa - minSucCutoff))
                CalculateSaturation_LinearFEHM = Math.Min(1, Math.Max(0, Sat_Calc))
            Else
                Throw New SVMaterialException(GlobalSettings.Language.Translate("ASaturatedVolumetricWaterContentMustFirstBeCalculatedForMaterial{param1}", aSoil.SoilName, , , , ))
            End If

        End Function

        Public Function CalculateVWC_CoreyFEHM(ByVal suction As Double) As Double
            ' There is no cutoff test here, but CalculateSaturation_CoreyFEHM returns 1 below the
            ' cutoff, so the result is still the cached satVWC there.
            CalculateVWC_CoreyFEHM = satVWC * CalculateSaturation_CoreyFEHM(suction)
        End Function

        ''' <summary>
        ''' Reads its parameters straight from the soil's Corey settings without any fitting call.
        ''' Only the satVWC validity check can make it throw.
        ''' </summary>
        Public Function CalculateSaturation_CoreyFEHM(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateSaturation_CoreyFEHM = 1
            ElseIf aSoil.SoilSettings_General.IssatVWCValid() Then
                Dim Res_Liq_Sat As Double = aSoil.SeepSoilCoreyFEHM.Res_Liq_Sat 'Residual Liquid Saturation
                Dim Res_Vap_Sat As Double = aSoil.SeepSoilCoreyFEHM.Res_Vap_Sat 'Residual Vapor Saturation
                ' The stored Cap_Pres_Zero_Sat value is scaled by 1000 before it is used as a
                ' suction.
                Dim suctionAtZeroSat As Double = 1000 * aSoil.SeepSoilCoreyFEHM.Cap_Pres_Zero_Sat 'Capillary Pressure at Zero Saturation
                Dim suctionAtResSat As Double = aSoil.SeepSoilCoreyFEHM.Sat_Cap_Pres_GoesToZero 'Sat at Capillary Pressure to go to Zero

                ' This local shadows the field and holds the cutoff recomputed for Corey_FEHM.
                Dim minSucCutoff As Double = Get_SuctionCutoff(SWCC.SWCC_METHOD.Corey_FEHM, aSoil)
                ' Straight line through Res_Liq_Sat at suctionAtZeroSat, clamped to the range 0 to
                ' 1. Example: Res_Liq_Sat = 0.1, suctionAtResSat = 0.9, suctionAtZeroSat = 1000,
                ' cutoff = 0 and suction 500 give 0.1 + (-0.0008) * (-500) = 0.5.
                Dim Sat_Calc As Double = Res_Liq_Sat + (Res_Liq_Sat - suctionAtResSat) / (suctionAtZeroSat - minSucCutoff) * (suction - suctionAtZeroSat)
                CalculateSaturation_CoreyFEHM = Math.Min(1, Math.Max(0, Sat_Calc))
            Else
                Throw New SVMaterialException(GlobalSettings.Language.Translate("ASaturatedVolumetricWaterContentMustFirstBeCalculatedForMaterial{param1}", aSoil.SoilName, , , , ))
            End If
        End Function

        Public Function CalculateVWC_vanGenuchten_FEHM(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateVWC_vanGenuchten_FEHM = satVWC
            Else
                CalculateVWC_vanGenuchten_FEHM = satVWC * CalculateSaturation_vanGenuchten_FEHM(suction)
            End If
        End Function

        ''' <summary>
        ''' Closed-form van Genuchten curve using alpha, n, m and the residual liquid saturation
        ''' from Get_VG_FEHM. satVWC is used only for the validity check.
        ''' </summary>
        Public Function CalculateSaturation_vanGenuchten_FEHM(ByVal suction As Double) As Double
            Dim Res_Liq_Sat As Double, alphaM As Double, n As Double, m As Double
            If suction < minSucCutoff Then
                CalculateSaturation_vanGenuchten_FEHM = 1
            ElseIf aSoil.SoilSettings_General.IssatVWCValid() AndAlso Get_VG_FEHM(aSoil, False, 0, True, alphaM, n, m, Res_Liq_Sat) Then
                ' Example: alphaM = 0.01, n = 2, m = 0.5, Res_Liq_Sat = 0.1 and suction 100 give 1
                ' / (1 + 1)^0.5 = 0.707, so saturation is 0.1 + 0.9 * 0.707 = 0.736.
                Dim Sat_Calc As Double = Res_Liq_Sat + (1 - Res_Liq_Sat) * (1 / Math.Pow(1 + Math.Pow(suction * alphaM, n), m))
                CalculateSaturation_vanGenuchten_FEHM = Math.Min(1, Math.Max(0, Sat_Calc))
            Else
                Throw New SVMaterialException(GlobalSettings.Language.Translate("ASaturatedVolumetricWaterContentMustFirstBeCalculatedForMaterial{param1}", aSoil.SoilName, , , , ))
            End If
        End Function


        Public Function CalculateVWC_LinearMinRlpFEHM(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateVWC_LinearMinRlpFEHM = satVWC
            Else
                CalculateVWC_LinearMinRlpFEHM = satVWC * CalculateSaturation_LinearMinRlpFEHM(suction)
            End If
        End Function

        Public Function CalculateSaturation_LinearMinRlpFEHM(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateSaturation_LinearMinRlpFEHM = 1
            Else
                Throw New NotImplementedException("CalculateSaturation_SWCCFB mehod has not been implemented")
            End If
        End Function

        Public Function CalculateVWC_vanGenuchtenBimodal(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateVWC_vanGenuchtenBimodal = satVWC
            Else
                CalculateVWC_vanGenuchtenBimodal = satVWC * CalculateSaturation_vanGenuchtenBimodal(suction)
            End If
        End Function

        Public Function CalculateSaturation_vanGenuchtenBimodal(ByVal suction As Double) As Double
            If suction < minSucCutoff Then
                CalculateSaturation_vanGenuchtenBimodal = 1
            Else
                Throw New NotImplementedException("CalculateSaturation_SWCCFB mehod has not been implemented")
            End If
        End Function

    End Class

End Namespace
