Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels
Partial Public Class SYMENIAGraphRoutines

    'This subroutine calculates the total storage SWCC Curve based on FlxAnalysis Soil parameters

    Public Shared Function Seep_Digi_Storage_Total(svDataSource As SYMENIAFrontEndModelSource,
                                             ByVal aSoil As OneSoil,
                                             ByVal theswccMethod As Materials.SVFlux.SWCC.SWCC_METHOD,
                                             ByVal nData As Integer,
                                             ByRef x_values As List(Of Double),
                                             ByRef y_values As List(Of Double),
                                             ByRef sLegend As String,
                                             ByRef nMarker As Integer,
                                             ByRef nLine As Integer,
                                             ByRef nColor As Integer,
                                             ByRef fStress As Double,
                                             ByVal nStorage As Boolean,
                                             ByVal nPts As Integer,
                                             ByVal blnShowMsg As Boolean,
                                             Optional ByRef nGallery As Integer = 0,
                                             Optional ByVal intStage As Integer = -1) As Integer

        ' This fills x_values and y_values with the storage curve for the chosen method and sets
        ' the legend and chart style values. It returns the point count, or 0 when data or
        ' parameters are missing.
        Dim i As Integer
        Dim nStorages As Integer

        Dim unitType As GeneralDEF.UNIT_TYPE = svDataSource.GlobalModelSettings.UnitType
        Dim sStressUnit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "Stress")

        'Define Digi Temp Variables
        Dim theswccMethodDigi As Materials.SVFlux.SWCC.SWCC_METHOD = theswccMethod
        Dim xMax As Double
        Dim nLog As Boolean

        'Define Voledsurement Temp arrays
        Dim VoledUserSuctionTemp As New List(Of Double)
        Dim Voled_Water_Content_Temp As New List(Of Double)

        'Define Temp Variables
        Dim PsNegMin As Double
        Dim PsMin As Double
        Dim theta_s As Double
        Dim afc As Double
        Dim bfc As Double
        Dim cfc As Double
        Dim dfc As Double
        Dim afx As Double
        Dim bfx As Double
        Dim cfx As Double

        'Define PDF Variables
        Dim alphaPDF As Double
        Dim nPDF As Double

        'Define Mualem dB Variables
        Dim alpha As Double
        Dim m As Double
        Dim theta_r As Double

        'Define Gardner, Brooks and Corey and Burdine Variables
        Dim aGardner As Double
        Dim bGardner As Double
        Dim aBrooks As Double
        Dim bBrooks As Double
        Dim aBurdine As Double
        Dim bBurdine As Double

        'Set variables for Bimodal
        Dim aBimodal As Double
        Dim bBimodal As Double
        Dim cBimodal As Double
        Dim nBimodal As Double
        Dim ps1 As Double
        Dim ps2 As Double

        'set variables for Gitirana and Peltatra
        Dim a1 As Double
        Dim a2 As Double
        Dim m1 As Double
        Dim m2 As Double

        Select Case theswccMethodDigi
            Case Materials.SVFlux.SWCC.SWCC_METHOD.None
                'Calculate X Min then calculate X Max, then form matrix
                'This is a special case just for the No voledured data and no Sigma-w data

                PsMin = 0.0
                nLog = True
                 ' With no method, mv is plotted as a flat line from the negative lower limit to
                 ' the upper limit, and nStorages stays 0.
                 GeneralCode.Get_FitEstimationLimits(theswccMethodDigi, unitType, aSoil, PsMin, xMax, PsNegMin, nLog)
                 x_values.Add(PsNegMin)
                 y_values.Add(aSoil.SoilSettings_SVFlux.mv)

                 x_values.Add(xMax)
                 y_values.Add(aSoil.SoilSettings_SVFlux.mv)

            Case Materials.SVFlux.SWCC.SWCC_METHOD.LaboratoryData
                'This is a special case just for the voledured data and no Sigma-w data

                If Not aSoil.SoilData.VoledUserSuction Is Nothing Then
                    If aSoil.SoilData.VoledUserSuction.Count > 0 Then

                        'Fill temporary arrays with voledured data within program
                        VoledUserSuctionTemp = New List(Of Double)(aSoil.SoilData.VoledUserSuction)

                        'Fill temporary arrays with voledured data within program
                        Voled_Water_Content_Temp = New List(Of Double)(aSoil.SoilData.VoledWater_Content)

                        'Sort voledureddata by increasing suction and fill the the x and y data arrays
                        SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForDoubleList(VoledUserSuctionTemp.Count, Voled_Water_Content_Temp, VoledUserSuctionTemp)

                        'Fill the data arrays
                        Fill_Storage_Array(VoledUserSuctionTemp, Voled_Water_Content_Temp, nStorages, x_values, y_values, "Storage data")

                    End If
                End If

                If nStorage = True Then
                    ' 1 changes changed water content to volumetric water storage
                    For i = 0 To nStorages - 1
                        ' Each slope is multiplied by its own mean suction and ln 10, which gives
                        ' d(theta)/d(log10 suction). Only the first nStorages points are scaled, and
                        ' with no data nothing changes.
                        y_values(i) = y_values(i) * Math.Log(10) * x_values(i)
                    Next
                End If

                sLegend = "Data"
                nMarker = 4
                nLine = 5
                nColor = 2
                nGallery = 18
            Case Materials.SVFlux.SWCC.SWCC_METHOD.InterpolatedLaboratoryData
                'This is a case to interpolate data

                If Not aSoil.SoilData.VoledUserSuction Is Nothing Then
                    If aSoil.SoilData.VoledUserSuction.Count > 0 Then

                        'Fill temporary arrays with voledured data within program
                        VoledUserSuctionTemp = New List(Of Double)(aSoil.SoilData.VoledUserSuction)
                        Voled_Water_Content_Temp = New List(Of Double)(aSoil.SoilData.VoledWater_Content)

                        'Sort voledureddata by increasing suction and fill the the x and y data arrays
                        SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForDoubleList(VoledUserSuctionTemp.Count, Voled_Water_Content_Temp, VoledUserSuctionTemp)

                        'Fill the data arrays
                        Fill_Storage_Array(VoledUserSuctionTemp, Voled_Water_Content_Temp, nStorages, x_values, y_values, "Interpolated storage data")

                    End If
                End If

                If nStorages > 0 Then
                    'Draw curve from voledured data if Seep_Linear function type is selected
                    nStorages = GeneralCode.Seep_Linear(aSoil.SoilUnit, nStorages, x_values, y_values, "LINLIN")
                End If

                If nStorage = True Then
                    ' 1 changes changed water content to volumetric water storage
                    For i = 0 To nStorages - 1
                        ' The same scaling is applied after interpolation, so it uses the count
                        ' Seep_Linear returned rather than the count of measured pairs.
                        y_values(i) = y_values(i) * Math.Log(10) * x_values(i)
                    Next
                End If

                sLegend = "Interpolated Storage"
                nMarker = 14
                nLine = 0
                nColor = 8
            Case Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing

                ' In all fitted cases, if a parameter lookup fails, nStorages stays 0 and the
                ' lists are left as passed in. The legend and marker values are still set.
                If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, theta_s) = True Then

                    If GeneralCode.Find_Param(Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, aSoil, intStage, blnShowMsg, afc, bfc, cfc, dfc) = True Then

                        ' nStorage is passed as the nPDF flag, so when it is True the slopes come
                        ' back per log10 cycle of suction. True adds the negative section. Both
                        ' apply in every fitted case below.
                        nStorages = Digi_Storage(Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, unitType, aSoil, theta_s, afc, bfc, cfc, dfc, nPts, x_values, y_values, nStorage, True) 'last one is added neg
                    End If

                End If

                'Set Peltatra Legend
                sLegend = "Peltatra and Xing Storage"
                nMarker = 14
                nLine = 0
                nColor = 11
            Case Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten

                If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, theta_s) = True Then

                    If GeneralCode.Find_Param(Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten, aSoil, intStage, blnShowMsg, afx, bfx, cfx) = True Then

                        'Get_VWC_AtResidualSuction() is not used since it uses the fitted residualSuction which can put a jump in the curve
                        If GeneralCode.Get_ResidualVWC(Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten, aSoil, True, intStage, blnShowMsg, theta_r) = True Then

                            nStorages = Digi_Storage(Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten, unitType, aSoil, theta_s, afx, bfx, cfx, theta_r, nPts, x_values, y_values, nStorage, True) 'last one is added neg
                        End If
                    End If
                End If

                'Set van Genuchten legend
                sLegend = "van Genuchten Storage"
                nMarker = 14
                nLine = 0
                nColor = 11

            Case Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem

                If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, theta_s) = True Then

                    If GeneralCode.Find_Param(Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem, aSoil, intStage, blnShowMsg, alpha, m) = True Then

                        If GeneralCode.Get_ResidualVWC(Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem, aSoil, True, intStage, blnShowMsg, theta_r) = True Then

                            'Digitizes function at each 1 log-cycle increment beginning ten percent (0.1) from
                            'the saturated water content (Theta = Theta_s) and ending at theta = Theta_r where
                            nStorages = Digi_Storage(Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem, unitType, aSoil, theta_s, alpha, m, theta_r, 0, nPts, x_values, y_values, nStorage, True)
                        End If
                    End If

                End If

                'Set van GenuchtenMualem Legend
                sLegend = "Mualem Storage"
                nMarker = 14
                nLine = 0
                nColor = 11

            Case Materials.SVFlux.SWCC.SWCC_METHOD.Gardner

                If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, theta_s) = True Then

                    If GeneralCode.Find_Param(Materials.SVFlux.SWCC.SWCC_METHOD.Gardner, aSoil, intStage, blnShowMsg, aGardner, bGardner) = True Then

                        If GeneralCode.Get_ResidualVWC(Materials.SVFlux.SWCC.SWCC_METHOD.Gardner, aSoil, True, intStage, blnShowMsg, theta_r) = True Then

                            'Digitizes function at each 1 log-cycle increment beginning ten percent (0.1) from
                            'the saturated water content (Theta = Theta_s) and ending at theta = Theta_r where
                            nStorages = Digi_Storage(Materials.SVFlux.SWCC.SWCC_METHOD.Gardner, unitType, aSoil, theta_s, aGardner, bGardner, theta_r, 0, nPts, x_values, y_values, nStorage, True)
                        End If
                    End If

                End If

                'Set Gardner Legend
                sLegend = "Gardner Storage"
                nMarker = 14
                nLine = 0
                nColor = 11
            Case Materials.SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey
                If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, theta_s) = True Then
                    If GeneralCode.Find_Param(Materials.SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey, aSoil, intStage, blnShowMsg, aBrooks, bBrooks) = True Then

                        If GeneralCode.Get_ResidualVWC(Materials.SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey, aSoil, True, intStage, blnShowMsg, theta_r) Then
                            'Digitizes function at each 1 log-cycle increment beginning ten percent (0.1) from
                            'the saturated water content (Theta = Theta_s) and ending at theta = Theta_r where
                            nStorages = Digi_Storage(Materials.SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey, unitType, aSoil, theta_s, aBrooks, bBrooks, theta_r, 0, nPts, x_values, y_values, nStorage, True)
                        End If
                    End If
                End If

                'Set Brooks and Corey Legend
                sLegend = "Brooks and Corey Storage"
                nMarker = 14
                nLine = 0
                nColor = 11
            Case Materials.SVFlux.SWCC.SWCC_METHOD.Burdine

                If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, theta_s) = True Then

                    If GeneralCode.Find_Param(Materials.SVFlux.SWCC.SWCC_METHOD.Burdine, aSoil, intStage, blnShowMsg, aBurdine, bBurdine) = True Then

                        If GeneralCode.Get_ResidualVWC(Materials.SVFlux.SWCC.SWCC_METHOD.Burdine, aSoil, True, intStage, blnShowMsg, theta_r) = True Then

                            'Digitizes function at each 1 log-cycle increment beginning ten percent (0.1) from
                            'the saturated water content (Theta = Theta_s) and ending at theta = Theta_r where
                            nStorages = Digi_Storage(Materials.SVFlux.SWCC.SWCC_METHOD.Burdine, unitType, aSoil, theta_s, aBurdine, bBurdine, theta_r, 0, nPts, x_values, y_values, nStorage, True)

                        End If
                    End If

                End If

                'Set Burdine Legend
                sLegend = "Burdine Storage"
                nMarker = 14
                nLine = 0
                nColor = 11
            Case Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal

                If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, theta_s) = True Then

                    ' The bimodal parameters are passed on in another order. ps2 takes the fourth
                    ' curve slot, and bBimodal, cBimodal, nBimodal and ps1 become j, K, l and s.
                    ' In Digi_Storage, ps2 is used only for the water content at minSuction, not
                    ' for the slope.
                    If GeneralCode.Find_Param(Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal, aSoil, intStage, blnShowMsg, alphaPDF, nPDF, aBimodal, bBimodal, cBimodal, nBimodal, ps1, ps2) = True Then

                        'Digitizes function at each 1 log-cycle increment beginning ten percent (0.1) from
                        'the saturated water content (Theta = Theta_s) and ending at theta = Theta_r where
                        nStorages = Digi_Storage(Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal, unitType, aSoil, theta_s, alphaPDF, nPDF, aBimodal, ps2, nPts, x_values, y_values, nStorage, True, bBimodal, cBimodal, nBimodal, ps1)
                    End If

                End If

                'Set Bimodal Legend
                sLegend = "Peltatra Bimodal Storage"
                nMarker = 14
                nLine = 0
                nColor = 11
            Case Materials.SVFlux.SWCC.SWCC_METHOD.GitiranaAndPeltatra

                If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, theta_s) = True Then

                    If GeneralCode.Find_Param(Materials.SVFlux.SWCC.SWCC_METHOD.GitiranaAndPeltatra, aSoil, intStage, blnShowMsg, a1, m1, a2, m2) = True Then

                        'Digitizes function at each 1 log-cycle increment beginning ten percent (0.1) from
                        'the saturated water content (Theta = Theta_s) and ending at theta = Theta_r where
                        nStorages = Digi_Storage(Materials.SVFlux.SWCC.SWCC_METHOD.GitiranaAndPeltatra, unitType, aSoil, theta_s, a1, m1, a2, m2, nPts, x_values, y_values, nStorage, True)
                    End If
                End If

                'Set Gitirana and Peltatra Legend
                sLegend = "Gitirana and Peltatra Storage"
                nMarker = 14
                nLine = 0
                nColor = 11
        End Select

        Return nStorages

    End Function

    '-----------------------------------------------------------------------------------------------------------------------------------------
    'Subroutine which digitizes a function for a given SWCC curve
    'This subroutine places the digitized function in an array
    'This overload is used for digitizing the total storage curve

    Public Shared Function Digi_Storage(ByVal theswccMethod As Materials.SVFlux.SWCC.SWCC_METHOD,
                                   ByVal unitType As GeneralDEF.UNIT_TYPE,
                               ByVal aSoil As OneSoil,
                               ByVal Theta_S As Double,
                               ByRef p1 As Double,
                               ByRef p2 As Double,
                               ByRef p3 As Double,
                               ByRef p4 As Double,
                               ByVal nPts As Integer,
                               ByVal x_values As List(Of Double),
                               ByVal y_values As List(Of Double),
                               nPDF As Boolean,
                               blnAddNeg As Boolean,
                               Optional ByVal j As Double = Double.MinValue,
                               Optional ByVal K As Double = Double.MinValue,
                               Optional ByVal l As Double = Double.MinValue,
                               Optional ByVal s As Double = Double.MinValue) As Integer

        ' The negative section and transition point are added first, then log-spaced slopes from
        ' minSuction to maxSuction. The lists are appended to, not cleared.
        Digi_Storage = 0
        Dim Nneg_pts As Integer = 0

        'Digitizes function at each 1 log-cycle increment beginning ten percent (0.1) from
        'the saturated water content (Theta = Theta_s) and ending at theta = Theta_r where
        Dim minSuction As Double
        Dim maxSuction As Double
        Dim negMinSuction As Double
        Dim logK As Boolean = True

        'Get min and max suction
        GeneralCode.Get_FitEstimationLimits(theswccMethod, unitType, aSoil, minSuction, maxSuction, negMinSuction, logK)

        'Determine the zero point kPa value for Water Content
        Dim dblScaleFactor As Double
        ' nPts is passed on by reference, so this call lowers it by the points it gives to the
        ' negative section. The log step below must therefore be worked out after this call. With
        ' nPts = 100, the call takes 10 points and leaves 90.
        Digi_Storage = Digi_m2wNegSuction(theswccMethod, aSoil, negMinSuction, minSuction, True, blnAddNeg, nPts, Nneg_pts, x_values, y_values, nPDF)

        dblScaleFactor = GeneralCode.genu_vwc(minSuction, p1, p2, p3, p4, maxSuction, theswccMethod, Theta_S)

        Dim sbase As Double

        ' This is the log-spaced step between minSuction and maxSuction, so both must be above
        ' zero. With minSuction 0.1, maxSuction 1e6 and nPts 90, sbase = ln(1e7) / 90 ≈ 0.179, so
        ' each suction is about 1.196 times the last.
        sbase = (System.Math.Log(maxSuction) - System.Math.Log(minSuction)) / nPts

        Digi_Storage = 1
        Dim i As Double, yslope As Double

        i = minSuction
        ' The count cap bounds the loop. The counter starts at 1, so the returned value counts
        ' only the positive-suction points, not the negative or transition points already in the
        ' lists.
        While i <= maxSuction And Digi_Storage < nPts * 2 + Nneg_pts
            Select Case theswccMethod
                Case Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing

                    yslope = GeneralCode.Curve_1_Slope(i, Theta_S, p1, p2, p3, p4, maxSuction)
                Case Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten

                    'p4 = Residual vwc
                    yslope = GeneralCode.Curve_2_Slope(i, Theta_S, p1, p2, p3, p4)
                Case Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                    'residual vwc not needed as used residual suction
                    yslope = GeneralCode.Curve_3_Slope(i, Theta_S, p1, p2, p3)
                Case Materials.SVFlux.SWCC.SWCC_METHOD.Gardner
                    yslope = GeneralCode.Curve_5_Slope(i, Theta_S, p1, p2, p3)
                Case Materials.SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey
                    yslope = GeneralCode.Curve_6_Slope(i, Theta_S, p1, p2, p3)
                Case Materials.SVFlux.SWCC.SWCC_METHOD.Burdine
                    'residual vwc not needed as used residual suction
                    yslope = GeneralCode.Curve_4_Slope(i, Theta_S, p1, p2, p3)
                Case Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal
                    yslope = GeneralCode.Curve_Slope_BI(i, Theta_S, s, p1, p2, p3, j, K, l, unitType)

                Case Materials.SVFlux.SWCC.SWCC_METHOD.GitiranaAndPeltatra
                    yslope = GeneralCode.Curve_8_Slope(i, p1, p2, p3, p4)
                Case Else
                    MessageBox.Show(GlobalSettings.Language.Translate("WrongCurveIndex"), "Digi_Storage", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End Select

            ' A slope of -9999 from the curve routine stops digitizing, and the points already
            ' added are kept.
            If yslope = -9999 Then
                Exit While
            End If
            If blnAddNeg Then
                ' The slope is multiplied by Theta_S over dblScaleFactor, which is the fitted
                ' water content at minSuction. A zero water content there would give an infinite
                ' slope.
                yslope = yslope * Theta_S / dblScaleFactor 'For volumetric water content.
            End If
            'Convert to log of water storage slope from water storage slope
            If nPDF Then
                ' Chain rule: d(theta)/d(log10 suction) = d(theta)/d(suction) × suction × ln 10.
                ' For example, a slope of 0.001 at suction 100 becomes about 0.230.
                yslope = yslope * Math.Log(10) * i
            End If
            x_values.Add(i)
            y_values.Add(yslope)
            Digi_Storage = Digi_Storage + 1
            ' The loop ends once the point at maxSuction has been added. The clamp below makes the
            ' last step land exactly on maxSuction, so the upper limit is plotted once and is not
            ' repeated until the count cap is reached.
            If i = maxSuction Then
                Exit While
            End If
            i = Math.Exp(Math.Log(i) + sbase)
            If i > maxSuction Then
                i = maxSuction
            End If
        End While

        Return Digi_Storage - 1

    End Function


    '-----------------------------------------------------------------------------------------------------------------------------------------
    'Subroutine which digitizes the negative section of a function for a given SWCC curve
    'This subroutine places the digitized negative portion of the function in two arrays
    '  1. array of negative suction values in XNeg()
    '  2. array of water or water storage values in YNeg()
    'This subroutine is used when negative suctions are permitted in the volumetric water content plot and the volumetric water content plot
    'The following functions can have negative suctions digitized
    '   1. Peltatra and Xing
    '   2. van Genuchten
    '   3. Gardner
    '   4. Burdine
    '   5. Brooks and Corey

    Public Shared Function Digi_m2wNegSuction(theswccMethod As Materials.SVFlux.SWCC.SWCC_METHOD, aSoil As OneSoil, sNegMin As Double, sMin As Double, nLog As Boolean, blnAddNeg As Boolean, ByRef nPts As Integer, ByRef nNegpts As Integer, ByRef x_values As List(Of Double), y_values As List(Of Double), nPDF As Boolean) As Integer

        Dim xNeg As Double, sbase As Double
        Digi_m2wNegSuction = 0

        'Does not create negative PDF and NS curve
        If blnAddNeg And aSoil.Get_SWCCWriteOption(theswccMethod) = WRITEOPTION.DATA Then

            ' Roughly a tenth of the points go to the negative side. CInt rounds half to even, so
            ' nPts = 25 gives 25 - 22 = 3. nNegpts must be at least 2 for the steps below to be
            ' finite.
            nNegpts = nPts - CInt(nPts * 0.9)
            nPts = nPts - nNegpts

            If nLog = True Then
                ' In log mode the step is (ln|sNegMin| - ln sMin) / (nNegpts - 1). With sNegMin
                ' -100, sMin 0.1 and nNegpts 10, the step is ln(1000) / 9 ≈ 0.768, so each magnitude
                ' is about 0.464 of the last.
                sbase = (Math.Log(Math.Abs(sNegMin)) - Math.Log(sMin)) / (nNegpts - 1)
            Else
                sbase = (sMin - sNegMin) / (nNegpts - 1)
            End If

            xNeg = Math.Abs(sNegMin)
            ' At most nNegpts - 1 points are added, running from -|sNegMin| toward zero. The
            ' return value counts these points and not the transition point.
            While xNeg >= -sMin And Digi_m2wNegSuction < nNegpts - 1
                x_values.Add(-xNeg)
                If nPDF Then
                    y_values.Add(-aSoil.SoilSettings_SVFlux.mv)
                Else
                    y_values.Add(aSoil.SoilSettings_SVFlux.mv)
                End If
                Digi_m2wNegSuction = Digi_m2wNegSuction + 1
                If nLog = True Then
                    If xNeg > 0 Then
                        xNeg = Math.Exp(Math.Log(xNeg) - sbase)
                    Else
                        xNeg = Math.Exp(Math.Log(-xNeg) + sbase)
                    End If
                Else
                    xNeg = xNeg - sbase
                End If
            End While

        End If
        'Digitizes water volume or mass at each 1 log-cycle increment for the positive part of the curve

        x_values.Add(sMin - aSoil.SoilSettings_SVFlux.transitionWidth)
        ' The transition point sits at sMin minus transitionWidth and always carries +mv, even
        ' when nPDF made the negative section -mv.
        y_values.Add(aSoil.SoilSettings_SVFlux.mv)

    End Function

    '-----------------------------------------------------------------------------------------------------------------------------------------
    'Subroutine which digitizes the negative section of the volumetric water content curve
    'The points run from -|sNegMin| toward zero with the same spacing as Digi_m2wNegSuction; below zero suction the
    'soil is saturated, so each carries the saturated volumetric water content. The points are appended to the lists.

    Public Shared Function Digi_vwcNegSuction(theswccMethod As Materials.SVFlux.SWCC.SWCC_METHOD, aSoil As OneSoil, sNegMin As Double, sMin As Double, nLog As Boolean, blnAddNeg As Boolean, ByRef nPts As Integer, ByRef nNegpts As Integer, ByRef x_values As List(Of Double), y_values As List(Of Double), nPDF As Boolean) As Integer

        Dim xNeg As Double, sbase As Double
        Digi_vwcNegSuction = 0
        If Not blnAddNeg Then Exit Function

        nNegpts = nPts - CInt(nPts * 0.9)
        nPts = nPts - nNegpts
        If nLog = True Then
            sbase = (Math.Log(Math.Abs(sNegMin)) - Math.Log(sMin)) / (nNegpts - 1)
        Else
            sbase = (sMin - sNegMin) / (nNegpts - 1)
        End If

        xNeg = Math.Abs(sNegMin)
        While xNeg >= -sMin And Digi_vwcNegSuction < nNegpts - 1
            x_values.Add(-xNeg)
            y_values.Add(aSoil.SoilSettings_General.satVWC)
            Digi_vwcNegSuction = Digi_vwcNegSuction + 1
            If nLog = True Then
                If xNeg > 0 Then
                    xNeg = Math.Exp(Math.Log(xNeg) - sbase)
                Else
                    xNeg = Math.Exp(Math.Log(-xNeg) + sbase)
                End If
            Else
                xNeg = xNeg - sbase
            End If
        End While

    End Function


    '   This function fills the storage array from the X and Y data arrays

    Public Shared Function Fill_Storage_Array(ByVal xTemp As List(Of Double),
                                        ByVal yTemp As List(Of Double),
                                        ByRef StoragePoints As Integer,
                                        ByRef x_values As List(Of Double),
                                        ByRef y_values As List(Of Double),
                                        ByVal strDataType As String) As Boolean


        Dim i As Integer
        Dim xp As Double
        Dim yp As Double
        Dim xpp As Double
        Dim ypp As Double
        Dim xp5 As Double
        Dim yp5 As Double
        Dim blnDataGood As Boolean = True
        Dim nDataPts As Integer = 0
        Dim sMessage As String

        'Clear Storage arrays
        x_values.Clear()
        y_values.Clear()

        'Calculate storage data from the y data arrays
        For i = 0 To xTemp.Count - 2
            xp = xTemp.Item(i) * (-1) 'Referenced on a suction basis
            yp = yTemp.Item(i)  'Data in terms of water metric
            ' nDataPts counts pairs before the checks, so it is already 1 when the first pair
            ' fails. StoragePoints still ends at 0 through blnDataGood.
            nDataPts = nDataPts + 1
            xpp = xTemp.Item(i + 1) * (-1) 'Referenced on a suction basis
            ' A repeated suction in the first pair gets a different message than a repeat later
            ' on. Either one stops filling.
            If xpp - xp = 0 And nDataPts = 1 Then
                MessageBox.Show(GlobalSettings.Language.Translate("TheCurrentProjectHasNotHadABatchAnalysisRun"), GlobalSettings.Language.Translate("Fill_Storage_Array"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                blnDataGood = False
                Exit For
            ElseIf xpp - xp = 0 Then
                MessageBox.Show(GlobalSettings.Language.Translate("SuctionValuesMustBeDecreasingAndUnique"), GlobalSettings.Language.Translate("Fill_Storage_Array"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                blnDataGood = False
                Exit For
            End If

            If blnDataGood = True Then

                ypp = yTemp.Item(i + 1)  'Data in terms of water metric

                xp5 = (xp + xpp) * (-1) / 2  'Average suction
                ' The slope is taken on negated suctions, which turns the water content lost per
                ' unit of suction into a positive number. Suctions 10 and 100 with water contents
                ' 0.40 and 0.31 give a point at suction 55 with slope (0.31 - 0.40) / (-100 + 10)
                ' = 0.001.
                yp5 = (ypp - yp) / (xpp - xp)  'slope of the SWCC curve

                ' A negative slope means water content rose with suction, and filling stops at the
                ' first one. A slope of exactly zero is accepted.
                If yp5 >= 0 Then
                    x_values.Add(xp5)
                    y_values.Add(yp5)
                Else
                    sMessage = strDataType & " can not be plotted. Zero or negative slope found!"

                    MessageBox.Show(GlobalSettings.Language.Translate(sMessage), GlobalSettings.Language.Translate("StorageGraph"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Fill_Storage_Array = False
                    Exit Function
                End If

            End If

        Next

        If nDataPts = 0 Then
            MessageBox.Show(GlobalSettings.Language.Translate("AllSWCCCurvesMustHaveAtLeastTwoPointsInATransientAnalysis"), GlobalSettings.Language.Translate("Fill_Storage_Array"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        If blnDataGood = False Then
            StoragePoints = 0
            Fill_Storage_Array = False
        Else
            StoragePoints = nDataPts
            Fill_Storage_Array = True
        End If

    End Function


End Class
End Namespace
