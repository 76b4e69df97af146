' Builds the x/y series for soil shear-strength graphs from a soil's direct-shear and triaxial
' test records. Callers pass a soil, a graph data object and a graph template. Each drawing
' routine adds a series definition and a label to the template, then the matching x/y series to
' the data, so series in the two objects stay paired by position. Digi_Shear_Total picks one
' private drawing routine from a GRAPH_TYPE value, and Digi_ShearSuction separately plots shear
' strength against suction. Records are grouped by specimen ID through GetShearDataSet and
' GetTriaxialDataSet, and Digi_Mohr samples the upper half of a circle for the circle plots.
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.Materials.SlopeSoil
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.View
Imports SYMENIA.Model

Namespace SVSFEModels.EvneRa.Common


    ''' <summary>
    ''' All members are Shared, so nothing carries over between calls except what callers put into
    ''' the template and data objects they pass.
    ''' </summary>
    Public Class ShearHelper

        Private Const STANDARD_POINTS As Integer = 50

        ''' <summary>
        ''' Digi_Shear_Total switches on these values; only some of them lead to a drawing routine
        ''' in this class.
        ''' </summary>
        Public Enum GRAPH_TYPE
            EXPERIMENTAL
            PELTATRA_AND_XING_PTF
            SHEAR_BOX_MOHR_CIRCLES
            SHEAR_BOX_SHEAR_DISPLACEMENT
            SHEAR_BOX_DISPLACEMENT
            SHEAR_BOX_VOID_RATIO_DISPLACEMENT
            MOHR_COULOMB_ENVELOPE
            SHEAR_BOX_MOHR_POINTS
            TRIAXIAL_MOHR_EFFECTIVE_STRESS
            TRIAXIAL_P_Q
            TRIAXIAL_MOHR_COULOMB_ENVELOPE
        End Enum

        ''' <summary>
        ''' Groups the soil's direct-shear records into one list per Shear_Box_Specimen_ID, keeping
        ''' the input order inside each list. For example, records with IDs A, B, A give A -&gt;
        ''' [r0, r2] and B -&gt; [r1]. It returns Nothing when the soil, its data or the record list
        ''' is missing or empty. Each record and its ID must be non-Nothing, because the ID is read
        ''' and used as a dictionary key.
        ''' </summary>
        Public Shared Function GetShearDataSet(ByVal aSoil As OneSoil, ByVal isMaxShearStress As Boolean) As Dictionary(Of String, List(Of DirectShear_Experimental))
            If aSoil Is Nothing OrElse aSoil.SoilData Is Nothing OrElse aSoil.SoilData.directShearData Is Nothing OrElse aSoil.SoilData.directShearData.Count = 0 Then
                Return Nothing
            Else
                Dim theDataSet As New Dictionary(Of String, List(Of DirectShear_Experimental))
                For index = 0 To aSoil.SoilData.directShearData.Count - 1
                    ' The first record always opens a new group. The dictionary is still empty at
                    ' that point, so this has the same effect as the Else branch below.
                    If index = 0 Then
                        Dim l As New List(Of DirectShear_Experimental)
                        l.Add(aSoil.SoilData.directShearData(index))
                        theDataSet.Add(aSoil.SoilData.directShearData(index).Shear_Box_Specimen_ID, l)
                    ElseIf theDataSet.ContainsKey(aSoil.SoilData.directShearData(index).Shear_Box_Specimen_ID) Then
                        theDataSet(aSoil.SoilData.directShearData(index).Shear_Box_Specimen_ID).Add(aSoil.SoilData.directShearData(index))
                    Else
                        Dim l As New List(Of DirectShear_Experimental)
                        l.Add(aSoil.SoilData.directShearData(index))
                        theDataSet.Add(aSoil.SoilData.directShearData(index).Shear_Box_Specimen_ID, l)
                    End If
                Next

                Return theDataSet
            End If
        End Function

        ''' <summary>
        ''' Returns the record with the largest Normal_Stress when isNormal is True, otherwise the
        ''' largest Shear_Stress when isShear is True. isNormal wins if both flags are set. Because
        ''' the test is a strict greater-than, ties keep the earliest record. Nothing entries are
        ''' skipped during the scan.
        ''' </summary>
        Public Shared Function GetMaxStressRecord(ByVal ShearList As List(Of DirectShear_Experimental), ByVal isNormal As Boolean, ByVal isShear As Boolean) As DirectShear_Experimental
            If ShearList Is Nothing OrElse ShearList.Count = 0 Then
                Return Nothing
            Else
                ' Double.MinValue as the starting best means the first non-Nothing record always
                ' replaces it.
                Dim aMaxStressValue As Double = Double.MinValue
                Dim aMaxIndex As Integer = 0
                For index = 0 To ShearList.Count - 1
                    If isNormal Then
                        If ShearList(index) IsNot Nothing AndAlso ShearList(index).Normal_Stress > aMaxStressValue Then
                            aMaxStressValue = ShearList(index).Normal_Stress
                            aMaxIndex = index
                        End If
                    ElseIf isShear Then
                        If ShearList(index) IsNot Nothing AndAlso ShearList(index).Shear_Stress > aMaxStressValue Then
                            aMaxStressValue = ShearList(index).Shear_Stress
                            aMaxIndex = index
                        End If
                    End If
                Next

                ' aMaxIndex stays 0 if no record beat the start value, which happens when both
                ' flags are False or every entry is Nothing. In those cases the first entry is
                ' returned, and it may itself be Nothing.
                Return ShearList(aMaxIndex)
            End If
        End Function

        ''' <summary>
        ''' Same grouping as GetShearDataSet, keyed by Triaxial_Specimen_ID for the triaxial
        ''' records. It has the same Nothing result on empty input and the same need for non-Nothing
        ''' records and IDs.
        ''' </summary>
        Public Shared Function GetTriaxialDataSet(ByVal aSoil As OneSoil, ByVal isMaxShearStress As Boolean) As Dictionary(Of String, List(Of ShearTriaxial_Experimental))
            If aSoil Is Nothing OrElse aSoil.SoilData Is Nothing OrElse aSoil.SoilData.shearTriaxialData Is Nothing OrElse aSoil.SoilData.shearTriaxialData.Count = 0 Then
                Return Nothing
            Else
                Dim theDataSet As New Dictionary(Of String, List(Of ShearTriaxial_Experimental))
                For index = 0 To aSoil.SoilData.shearTriaxialData.Count - 1
                    If index = 0 Then
                        Dim l As New List(Of ShearTriaxial_Experimental)
                        l.Add(aSoil.SoilData.shearTriaxialData(index))
                        theDataSet.Add(aSoil.SoilData.shearTriaxialData(index).Triaxial_Specimen_ID, l)
                    ElseIf theDataSet.ContainsKey(aSoil.SoilData.shearTriaxialData(index).Triaxial_Specimen_ID) Then
                        theDataSet(aSoil.SoilData.shearTriaxialData(index).Triaxial_Specimen_ID).Add(aSoil.SoilData.shearTriaxialData(index))
                    Else
                        Dim l As New List(Of ShearTriaxial_Experimental)
                        l.Add(aSoil.SoilData.shearTriaxialData(index))
                        theDataSet.Add(aSoil.SoilData.shearTriaxialData(index).Triaxial_Specimen_ID, l)
                    End If
                Next

                Return theDataSet
            End If
        End Function

        ''' <summary>
        ''' Picks the record with the largest Sigma_1, skipping Nothing entries; ties keep the
        ''' earliest one. If no entry is compared, it falls back to the first element.
        ''' </summary>
        Public Shared Function GetMaxSigmaRecord(ByVal ShearList As List(Of ShearTriaxial_Experimental)) As ShearTriaxial_Experimental
            If ShearList Is Nothing OrElse ShearList.Count = 0 Then
                Return Nothing
            Else
                Dim aMaxStressValue As Double = Double.MinValue
                Dim aMaxIndex As Integer = 0
                For index = 0 To ShearList.Count - 1
                    If ShearList(index) IsNot Nothing AndAlso ShearList(index).Sigma_1 > aMaxStressValue Then
                        aMaxStressValue = ShearList(index).Sigma_1
                        aMaxIndex = index
                    End If
                Next
                Return ShearList(aMaxIndex)
            End If
        End Function

        ''' <summary>
        ''' Plots shear strength against suction for the net stress given in effective. It adds up
        ''' to two series: a predicted curve sampled over the soil's suction range, then the
        ''' laboratory direct-shear points. It stops without adding anything when the soil is
        ''' Nothing, when the effective angle or cohesion fails validation, or when the soil has no
        ''' SVFlux settings.
        ''' </summary>
        Public Shared Sub Digi_ShearSuction(ByVal effective As Double, ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD, ByVal theTemplate As SYMENIAGraphTemplate, ByVal theModel As LanroRenModel)
            ' With no template passed in, one is taken from the model's view template collection
            ' under a fixed key.
            If theTemplate Is Nothing Then
                theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(394)
            End If

            If theData Is Nothing Then
                theData = New SYMENIAGraphDataD
            End If

            If aSoil Is Nothing Then
                Exit Sub
            End If
            If Not SYMENIAUtilities.Validator.IsValidDouble(aSoil.aSlopeSoil.ShearBox.Shear_Effective_Angle) OrElse Not SYMENIAUtilities.Validator.IsValidDouble(aSoil.aSlopeSoil.ShearBox.Shear_Effective_Cohesion) OrElse aSoil.SoilSettings_SVFlux Is Nothing Then
                Exit Sub
            End If

            ' aUson is the step between suction samples. It is measured in natural-log units when
            ' the suction axis is logarithmic, and in suction units otherwise.
            Dim aUson As Double
            Dim temp As Double
            Dim xary, yary As List(Of Double)
            Dim aMinSuction As Double
            xary = Nothing
            yary = Nothing
            temp = Nothing

            ' The predicted curve is drawn only for the Peltatra and Xing SWCC method. Otherwise
            ' aMinSuction stays 0 for the laboratory plot below.
            If aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.PeltatraAndXing AndAlso SYMENIAUtilities.Validator.IsValidDouble(aSoil.aSlopeSoil.ShearBox.Shear_Effective_Angle) AndAlso SYMENIAUtilities.Validator.IsValidDouble(aSoil.aSlopeSoil.ShearBox.Shear_Effective_Cohesion) Then
                ' These locals are filled by Find_Param below and passed on to genu_shear.
                Dim par_a As Double
                Dim par_n As Double
                Dim par_m As Double
                Dim par_hr As Double
                Dim delat_theta_s As Double
                Dim Theta_s As Double
                Dim x_plt1 As Double
                Dim x_plt2 As Double
                Dim x_plt3 As Double
                Dim x_plt4 As Double
                Dim x_plt5 As Double
                Dim x_plt6 As Double
                Dim wg As Double
                Dim am3 As Double

                ' Both Get_Theta_S and Find_Param must report success before the curve is built.
                ' If either fails, only the laboratory points are drawn, and aMinSuction is still
                ' 0.
                If GeneralCode.Get_Theta_S(aSoil, False, Theta_s) Then
                    If GeneralCode.Find_Param(SWCC.SWCC_METHOD.PeltatraAndXing, aSoil, -1, False, par_a, par_n, par_m, par_hr, delat_theta_s, x_plt1, x_plt2, x_plt3, x_plt4, x_plt5, x_plt6, wg, am3) Then

                        Dim aTempMinSuction As Double
                        Dim aTempMaxSuction As Double
                        Dim aLog As Boolean = False
                        Dim aLin As Integer = 0

                        ' Fills the suction range, whether it is log-spaced, and aLin, the number
                        ' of intervals that range is split into.
                        SVSFEModels.Materials.SV5_Graph_Properties.Get_SuctionMinMax(aSoil.SoilUnit, aTempMinSuction, aTempMaxSuction, aLog, aLin)
                        aMinSuction = aTempMinSuction
                        Dim iter As Integer = 0

                        If aLog Then
                            ' Worked example for the log case: a range of 1 to 1000 with aLin 3
                            ' gives a step of ln(1000)/3 ≈ 2.303, so samples fall at 1, 10, 100
                            ' and 1000. A linear range of 0 to 300 with aLin 3 steps by 100.
                            aUson = (Math.Log(aTempMaxSuction) - Math.Log(aTempMinSuction)) / aLin
                        Else
                            aUson = (aTempMaxSuction - aTempMinSuction) / aLin
                        End If
                        'Everything up to here is just cleaning up to get the unstaurated experimental lab point

                        'Peltatra and Xing 
                        Dim aTempCohesion As Double = aSoil.aSlopeSoil.ShearBox.Shear_Effective_Cohesion
                        Dim aTempFrictionAngle As Double = aSoil.aSlopeSoil.ShearBox.Shear_Effective_Angle

                        xary = New List(Of Double)
                        yary = New List(Of Double)
                        ' aTempMinSuction is used as the moving sample position. Clamping it to
                        ' the maximum and then testing for equality makes the last sample land
                        ' exactly on the upper bound, where the loop ends.
                        Do While aTempMinSuction <= aTempMaxSuction
                            ' The shear strength at this suction is worked out from the effective
                            ' stress, cohesion, friction angle, the shear parameter, the fitted
                            ' SWCC parameters and Theta_s.
                            temp = GeneralCode.genu_shear(effective, aTempCohesion, aTempFrictionAngle, aTempMinSuction, aSoil.aSlopeSoil.ShearBox.Shear_Parameter, par_a, par_n, par_m, par_hr, wg, aSoil.SoilSettings_SVFlux.swccMethod, Theta_s)

                            'error catch in case effective stress is too small
                            If temp < 0 Then
                                temp = 0
                            End If
                            xary.Add(aTempMinSuction)
                            yary.Add(temp)
                            iter = iter + 1

                            If aTempMinSuction = aTempMaxSuction Then
                                Exit Do
                            Else
                                If aLog Then
                                    ' For log spacing the next sample is found by stepping in log
                                    ' space, so each step multiplies suction by the same factor.
                                    aTempMinSuction = Math.Exp(Math.Log(aTempMinSuction) + aUson)
                                Else
                                    aTempMinSuction = aTempMinSuction + aUson
                                End If

                                ' Rounding or a step that overshoots the maximum is clamped here.
                                ' Without the clamp the top of the range would be skipped and the
                                ' loop would end early.
                                If aTempMinSuction > aTempMaxSuction Then
                                    aTempMinSuction = aTempMaxSuction
                                End If
                            End If
                        Loop

                        ' The definition and label must be added before the data series so that
                        ' template entries and data series keep the same order.
                        theTemplate.AddSeriesDefinition(SYMENIAGraphTemplate.ApplicationFonts.RL1014a2, SYMENIAGraphTemplate.ApplicationColors.RL1014a, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                        theTemplate.AddSeriesLabel("Peltatra and Xing PTF", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                        theData.AddASeries(xary, yary)
                    End If
                End If
            End If

            ' Each laboratory point is plotted at suction = Pore_Air_Pressure −
            ' Pore_Water_Pressure against its Shear_Stress. For example, 50 and 20 give x = 30.
            ' Nothing records are skipped.
            If aSoil.SoilData IsNot Nothing AndAlso aSoil.SoilData.directShearData IsNot Nothing AndAlso aSoil.SoilData.directShearData.Count > 0 Then
                xary = New List(Of Double)
                yary = New List(Of Double)
                For Each cmpt In aSoil.SoilData.directShearData
                    If cmpt IsNot Nothing Then
                        ' A zero-suction point is moved to aMinSuction, the lower bound of the
                        ' predicted curve, so it sits at the left edge of the plot. If no curve
                        ' was built, aMinSuction is 0.
                        If cmpt.Pore_Air_Pressure - cmpt.Pore_Water_Pressure = 0 Then
                            xary.Add(aMinSuction)
                        Else
                            xary.Add(cmpt.Pore_Air_Pressure - cmpt.Pore_Water_Pressure)
                        End If

                        yary.Add(cmpt.Shear_Stress)
                    End If
                Next

                theTemplate.AddSeriesDefinition(SYMENIAGraphTemplate.ApplicationFonts.RL1014a2, SYMENIAGraphTemplate.ApplicationColors.RL1007, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.POINTS, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                theTemplate.AddSeriesLabel("Laboratory Data", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                theData.AddASeries(xary, yary)
            End If
        End Sub

        ''' <summary>
        ''' Dispatches on GraphType. EXPERIMENTAL, PELTATRA_AND_XING_PTF,
        ''' SHEAR_BOX_SHEAR_DISPLACEMENT, SHEAR_BOX_DISPLACEMENT and
        ''' SHEAR_BOX_VOID_RATIO_DISPLACEMENT add no series here.
        ''' </summary>
        Public Shared Sub Digi_Shear_Total(ByVal GraphType As GRAPH_TYPE, ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD, ByVal theTemplate As SYMENIAGraphTemplate, ByVal theModel As LanroRenModel)
            ' The same template fallback as Digi_ShearSuction. The resolved template is passed on,
            ' so each called routine receives a non-Nothing template.
            If theTemplate Is Nothing Then
                theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(394)
            End If

            If theData Is Nothing Then
                theData = New SYMENIAGraphDataD
            End If

            ' Only SoilData is checked here. Each called routine also checks that its own record
            ' list is present and non-empty before drawing.
            If aSoil Is Nothing OrElse aSoil.SoilData Is Nothing Then
                Exit Sub
            End If

            Select Case GraphType
                Case GRAPH_TYPE.EXPERIMENTAL
                Case GRAPH_TYPE.PELTATRA_AND_XING_PTF
                Case GRAPH_TYPE.SHEAR_BOX_MOHR_CIRCLES
                    Digi_Mohr_Coulomb_circle(aSoil, theData, theTemplate, theModel)
                Case GRAPH_TYPE.SHEAR_BOX_SHEAR_DISPLACEMENT
                Case GRAPH_TYPE.SHEAR_BOX_DISPLACEMENT
                Case GRAPH_TYPE.SHEAR_BOX_VOID_RATIO_DISPLACEMENT
                Case GRAPH_TYPE.MOHR_COULOMB_ENVELOPE
                    Digi_Mohr_Coulomb_envlope(aSoil, theData, theTemplate, theModel)
                Case GRAPH_TYPE.SHEAR_BOX_MOHR_POINTS
                    Digi_DirectShear_Experimental(aSoil, theData, theTemplate, theModel)
                Case GRAPH_TYPE.TRIAXIAL_MOHR_EFFECTIVE_STRESS
                    Digi_Triaxial_Mohr_circle(aSoil, theData, theTemplate, theModel)
                Case GRAPH_TYPE.TRIAXIAL_P_Q
                    Digi_ShearTriaxial_Experimental(aSoil, theData, theTemplate, theModel)
                Case GRAPH_TYPE.TRIAXIAL_MOHR_COULOMB_ENVELOPE
                    Digi_Triaxial_Mohr_Coulomb_envlope(aSoil, theData, theTemplate, theModel)
            End Select
        End Sub

        ''' <summary>
        ''' Draws p-q points for triaxial records, with one point series per specimen ID. For each
        ''' record, x = (Sigma_1 + Sigma_3)/2 − Pore_Air_Pressure and y = (Sigma_1 − Sigma_3)/2. For
        ''' example, 300, 100 and 20 give (180, 100).
        ''' </summary>
        Private Shared Sub Digi_ShearTriaxial_Experimental(ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD, ByVal theTemplate As SYMENIAGraphTemplate, ByVal theModel As LanroRenModel)
            If theTemplate Is Nothing Then
                theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(394)
            End If

            If theData Is Nothing Then
                theData = New SYMENIAGraphDataD
            End If

            If aSoil Is Nothing OrElse aSoil.SoilData Is Nothing OrElse aSoil.SoilData.shearTriaxialData Is Nothing OrElse aSoil.SoilData.shearTriaxialData.Count = 0 Then
                Exit Sub
            End If
            Dim xary As List(Of Double)
            Dim yary As List(Of Double)
            Dim iColor As Integer
            xary = Nothing
            yary = Nothing

            Dim dKeyValuePairs As Dictionary(Of String, List(Of ShearTriaxial_Experimental))
            dKeyValuePairs = GetTriaxialDataSet(aSoil, False)
            ' The colour index starts at 1 and is taken modulo the list length. The first specimen
            ' therefore uses the list's second entry, and the choice wraps to the first entry
            ' after the last.
            iColor = 1
            If dKeyValuePairs IsNot Nothing AndAlso dKeyValuePairs.Count > 0 Then
                Dim aColorList As List(Of Integer)
                aColorList = New List(Of Integer)
                aColorList.Add(139)
                aColorList.Add(126)
                aColorList.Add(398)
                aColorList.Add(397)
                aColorList.Add(398)
                For Each cmpt In dKeyValuePairs
                    If cmpt.Value IsNot Nothing AndAlso cmpt.Value.Count > 0 Then
                        xary = New List(Of Double)
                        yary = New List(Of Double)

                        For Each singlecmpt In cmpt.Value
                            xary.Add((singlecmpt.Sigma_1 + singlecmpt.Sigma_3) / 2 - singlecmpt.Pore_Air_Pressure)
                            yary.Add((singlecmpt.Sigma_1 - singlecmpt.Sigma_3) / 2)
                        Next

                        ' Each specimen is labelled with its ID, which is the dictionary key.
                        theTemplate.AddSeriesDefinition(SYMENIAGraphTemplate.ApplicationFonts.RL1014a2, aColorList(iColor Mod aColorList.Count), SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.POINTS, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                        theTemplate.AddSeriesLabel(cmpt.Key, SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                        theData.AddASeries(xary, yary)
                        iColor = iColor + 1
                    End If
                Next
            End If
        End Sub


        ''' <summary>
        ''' Draws direct-shear points with one series per Shear_Box_Specimen_ID. x is Normal_Stress
        ''' minus Pore_Air_Pressure and y is Shear_Stress; for example, 200 and 50 give x = 150.
        ''' Colours are chosen with the same 1-based modulo scheme as the triaxial points.
        ''' </summary>
        Private Shared Sub Digi_DirectShear_Experimental(ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD, ByVal theTemplate As SYMENIAGraphTemplate, ByVal theModel As LanroRenModel)
            If theTemplate Is Nothing Then
                theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(394)
            End If

            If theData Is Nothing Then
                theData = New SYMENIAGraphDataD
            End If

            If aSoil Is Nothing OrElse aSoil.SoilData Is Nothing OrElse aSoil.SoilData.directShearData Is Nothing OrElse aSoil.SoilData.directShearData.Count = 0 Then
                Exit Sub
            End If
            Dim xary As List(Of Double)
            Dim yary As List(Of Double)
            Dim iColor As Integer
            xary = Nothing
            yary = Nothing

            Dim dKeyValuePairs As Dictionary(Of String, List(Of DirectShear_Experimental))
            dKeyValuePairs = GetShearDataSet(aSoil, False)
            iColor = 1
            If dKeyValuePairs IsNot Nothing AndAlso dKeyValuePairs.Count > 0 Then
                Dim aColorList As List(Of Integer)
                aColorList = New List(Of Integer)
                aColorList.Add(139)
                aColorList.Add(126)
                aColorList.Add(398)
                aColorList.Add(397)
                aColorList.Add(398)
                For Each cmpt In dKeyValuePairs
                    If cmpt.Value IsNot Nothing AndAlso cmpt.Value.Count > 0 Then
                        xary = New List(Of Double)
                        yary = New List(Of Double)

                        For Each singlecmpt In cmpt.Value
                            xary.Add(singlecmpt.Normal_Stress - singlecmpt.Pore_Air_Pressure)
                            yary.Add(singlecmpt.Shear_Stress)
                        Next

                        theTemplate.AddSeriesDefinition(SYMENIAGraphTemplate.ApplicationFonts.RL1014a2, aColorList(iColor Mod aColorList.Count), SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.POINTS, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                        theTemplate.AddSeriesLabel(cmpt.Key, SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                        theData.AddASeries(xary, yary)
                        iColor = iColor + 1
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Draws the Mohr-Coulomb envelope as a straight line from (0, cohesion) to an end x equal
        ''' to the largest Normal_Stress plus the largest Shear_Stress. The line needs valid
        ''' effective angle and cohesion values and at least one direct-shear record.
        ''' </summary>
        Private Shared Sub Digi_Mohr_Coulomb_envlope(ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD, ByVal theTemplate As SYMENIAGraphTemplate, ByVal theModel As LanroRenModel)
            If theTemplate Is Nothing Then
                theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(394)
            End If

            If theData Is Nothing Then
                theData = New SYMENIAGraphDataD
            End If

            If aSoil Is Nothing OrElse aSoil.SoilData Is Nothing OrElse aSoil.SoilData.directShearData Is Nothing OrElse aSoil.SoilData.directShearData.Count = 0 Then
                Exit Sub
            End If

            If Not SYMENIAUtilities.Validator.IsValidDouble(aSoil.aSlopeSoil.ShearBox.Shear_Effective_Angle) OrElse Not SYMENIAUtilities.Validator.IsValidDouble(aSoil.aSlopeSoil.ShearBox.Shear_Effective_Cohesion) Then
                Exit Sub
            End If
            Dim xary As List(Of Double)
            Dim yary As List(Of Double)
            xary = Nothing
            yary = Nothing

            ' The two maxima are found on their own across all records, so they can come from
            ' different records. Raw Normal_Stress is used here, not the value net of pore-air
            ' pressure.
            Dim maxNormalStress As Double = Double.MinValue
            Dim maxShearStress As Double = Double.MinValue
            For Each cmpt In aSoil.SoilData.directShearData
                If cmpt IsNot Nothing Then
                    If cmpt.Normal_Stress > maxNormalStress Then
                        maxNormalStress = cmpt.Normal_Stress
                    End If
                    If cmpt.Shear_Stress > maxShearStress Then
                        maxShearStress = cmpt.Shear_Stress
                    End If
                End If
            Next

            xary = New List(Of Double)
            yary = New List(Of Double)
            xary.Add(0)
            yary.Add(aSoil.aSlopeSoil.ShearBox.Shear_Effective_Cohesion)
            xary.Add(maxNormalStress + maxShearStress)
            ' The angle is held in degrees and converted to radians for Tan. For example, cohesion
            ' 10, angle 30°, max normal 200 and max shear 120 give an end point of (320, 0.5774 ×
            ' 320 + 10 ≈ 194.75).
            yary.Add(Math.Tan(aSoil.aSlopeSoil.ShearBox.Shear_Effective_Angle * System.Math.PI / 180) * (maxNormalStress + maxShearStress) + aSoil.aSlopeSoil.ShearBox.Shear_Effective_Cohesion)

            theTemplate.AddSeriesDefinition(SYMENIAGraphTemplate.ApplicationFonts.RL1014a2, SYMENIAGraphTemplate.ApplicationColors.RL1014a, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
            theTemplate.AddSeriesLabel("Mohr-Coulomb Envelope", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
            theData.AddASeries(xary, yary)
        End Sub

        ''' <summary>
        ''' The triaxial version of the envelope. It first converts each record to the same p-q
        ''' values as Digi_ShearTriaxial_Experimental, then ends the line at the largest p plus the
        ''' largest q, using the triaxial angle and cohesion.
        ''' </summary>
        Private Shared Sub Digi_Triaxial_Mohr_Coulomb_envlope(ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD, ByVal theTemplate As SYMENIAGraphTemplate, ByVal theModel As LanroRenModel)
            If theTemplate Is Nothing Then
                theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(394)
            End If
            If theData Is Nothing Then
                theData = New SYMENIAGraphDataD
            End If

            If aSoil Is Nothing OrElse aSoil.SoilData Is Nothing OrElse aSoil.SoilData.shearTriaxialData Is Nothing OrElse aSoil.SoilData.shearTriaxialData.Count = 0 Then
                Exit Sub
            End If

            If Not SYMENIAUtilities.Validator.IsValidDouble(aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Effective_Angle) OrElse Not SYMENIAUtilities.Validator.IsValidDouble(aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Effective_Cohesion) Then
                Exit Sub
            End If
            Dim xary As List(Of Double)
            Dim yary As List(Of Double)
            Dim maxNormalStress As Double = Double.MinValue
            Dim maxShearStress As Double = Double.MinValue
            xary = New List(Of Double)
            yary = New List(Of Double)
            For Each cmpt In aSoil.SoilData.shearTriaxialData
                If cmpt IsNot Nothing Then
                    xary.Add((cmpt.Sigma_1 + cmpt.Sigma_3) / 2 - cmpt.Pore_Air_Pressure)
                    yary.Add((cmpt.Sigma_1 - cmpt.Sigma_3) / 2)
                End If
            Next
            ' xary and yary are filled in step above, so one index gives p and q for the same
            ' record. The maxima may still come from different records.
            For index = 0 To xary.Count - 1
                If xary(index) > maxNormalStress Then
                    maxNormalStress = xary(index)
                End If
                If yary(index) > maxShearStress Then
                    maxShearStress = yary(index)
                End If
            Next
            ' The p-q lists are replaced by the two end points of the line. For example, p 180, q
            ' 100, cohesion 5 and angle 25° give an end point of (280, 0.4663 × 280 + 5 ≈ 135.57).
            xary = New List(Of Double)
            yary = New List(Of Double)
            xary.Add(0)
            yary.Add(aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Effective_Cohesion)
            xary.Add(maxNormalStress + maxShearStress)
            yary.Add(Math.Tan(aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Effective_Angle * System.Math.PI / 180) * (maxNormalStress + maxShearStress) + aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Effective_Cohesion)

            theTemplate.AddSeriesDefinition(SYMENIAGraphTemplate.ApplicationFonts.RL1014a2, SYMENIAGraphTemplate.ApplicationColors.RL1014a, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
            theTemplate.AddSeriesLabel("Mohr-Coulomb Envelope", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
            theData.AddASeries(xary, yary)
        End Sub

        ''' <summary>
        ''' Draws one Mohr circle per triaxial record, without grouping by specimen. Both principal
        ''' stresses are taken net of Pore_Air_Pressure. The centre is their mean and the radius is
        ''' half their absolute difference, so the order of Sigma_1 and Sigma_3 does not change the
        ''' circle.
        ''' </summary>
        Private Shared Sub Digi_Triaxial_Mohr_circle(ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD, ByVal theTemplate As SYMENIAGraphTemplate, ByVal theModel As LanroRenModel)
            If theTemplate Is Nothing Then
                theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(394)
            End If
            If theData Is Nothing Then
                theData = New SYMENIAGraphDataD
            End If
            If aSoil Is Nothing OrElse aSoil.SoilData Is Nothing OrElse aSoil.SoilData.shearTriaxialData Is Nothing OrElse aSoil.SoilData.shearTriaxialData.Count = 0 Then
                Exit Sub
            End If
            Dim xary As List(Of Double)
            Dim yary, unsatary As List(Of Double)
            xary = Nothing
            yary = Nothing
            unsatary = Nothing
            Dim iColor As Integer = 1
            Dim sigma_t As Double
            Dim sigma_m As Double
            For Each cmpt In aSoil.SoilData.shearTriaxialData
                If cmpt IsNot Nothing Then
                    xary = New List(Of Double)
                    yary = New List(Of Double)
                    unsatary = New List(Of Double)

                    sigma_t = (cmpt.Sigma_1 - cmpt.Pore_Air_Pressure)
                    sigma_m = (cmpt.Sigma_3 - cmpt.Pore_Air_Pressure)
                    ' For example, Sigma_1 300, Sigma_3 100 and pore air 20 give net stresses 280
                    ' and 80. That makes the centre 180 and the radius 100, so the circle spans x
                    ' from 80 to 280 using 101 points.
                    ShearHelper.Digi_Mohr((sigma_t + sigma_m) / 2, Math.Abs(sigma_t - sigma_m) / 2, 100, xary, yary)
                    For index = 0 To xary.Count - 1
                        unsatary.Add(cmpt.Pore_Air_Pressure - cmpt.Pore_Water_Pressure)
                    Next
                    theTemplate.AddSeriesDefinition(SYMENIAGraphTemplate.ApplicationFonts.RL1014a2, SYMENIAGraphTemplate.ApplicationColors.RL1014a, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                    ' Each circle is labelled with its record's Sigma_1 value, so records with
                    ' equal Sigma_1 get the same label.
                    theTemplate.AddSeriesLabel(cmpt.Sigma_1 & " Circle", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                    theData.AddASeries(xary, yary)
                    iColor = iColor + 1
                End If
            Next
        End Sub


        ''' <summary>
        ''' Draws one circle per direct-shear specimen from the record with the largest Shear_Stress
        ''' in that group. The centre sits at the net normal stress plus tan(angle) × shear, and the
        ''' radius is sqrt(shear² + (tan(angle) × shear)²). The circle therefore passes through the
        ''' measured point, and its tangent there has slope tan(angle).
        ''' </summary>
        Private Shared Sub Digi_Mohr_Coulomb_circle(ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD, ByVal theTemplate As SYMENIAGraphTemplate, ByVal theModel As LanroRenModel)
            If theTemplate Is Nothing Then
                theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(394)
            End If

            If theData Is Nothing Then
                theData = New SYMENIAGraphDataD
            End If

            If aSoil Is Nothing OrElse aSoil.SoilData Is Nothing OrElse aSoil.SoilData.directShearData Is Nothing OrElse aSoil.SoilData.directShearData.Count = 0 Then
                Exit Sub
            End If
            If Not SYMENIAUtilities.Validator.IsValidDouble(aSoil.aSlopeSoil.ShearBox.Shear_Effective_Angle) OrElse Not SYMENIAUtilities.Validator.IsValidDouble(aSoil.aSlopeSoil.ShearBox.Shear_Effective_Cohesion) Then
                Exit Sub
            End If
            Dim xary As List(Of Double)
            Dim yary As List(Of Double)
            xary = Nothing
            yary = Nothing
            Dim iColor As Integer = 1

            Dim dKeyValuePairs As Dictionary(Of String, List(Of DirectShear_Experimental))
            dKeyValuePairs = GetShearDataSet(aSoil, False)

            Dim shear_u As Double
            Dim shear_t As Double
            Dim shear_m As Double
            If dKeyValuePairs IsNot Nothing AndAlso dKeyValuePairs.Count > 0 Then
                For Each cmpt In dKeyValuePairs
                    If cmpt.Value IsNot Nothing AndAlso cmpt.Value.Count > 0 Then
                        xary = New List(Of Double)
                        yary = New List(Of Double)

                        Dim maxStressRecord As DirectShear_Experimental
                        ' The flags (False, True) select the largest Shear_Stress rather than the
                        ' largest Normal_Stress.
                        maxStressRecord = GetMaxStressRecord(cmpt.Value, False, True)
                        If maxStressRecord Is Nothing Then
                            ' A Nothing result happens only when every entry in the group is
                            ' Nothing; such a group is skipped.
                            Continue For
                        Else
                            shear_u = maxStressRecord.Normal_Stress - maxStressRecord.Pore_Air_Pressure
                            shear_t = Math.Tan(aSoil.aSlopeSoil.ShearBox.Shear_Effective_Angle * System.Math.PI / 180) * maxStressRecord.Shear_Stress
                            shear_m = shear_u + shear_t 'normal stress of circle '
                            ' For example, normal 200, pore air 0, shear 100 and angle 45° give a
                            ' centre of 300 and a radius of √2 × 100 ≈ 141.42. That is exactly the
                            ' distance from (300, 0) to the measured point (200, 100).
                            Dim radius As Double = Math.Sqrt((maxStressRecord.Shear_Stress ^ 2) + (shear_t ^ 2))
                            ShearHelper.Digi_Mohr(shear_m, radius, 100, xary, yary)
                            theTemplate.AddSeriesDefinition(SYMENIAGraphTemplate.ApplicationFonts.RL1014a2, SYMENIAGraphTemplate.ApplicationColors.RL1014a, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                            theTemplate.AddSeriesLabel(cmpt.Key & " Circle", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                            theData.AddASeries(xary, yary)
                            iColor = iColor + 1
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Fills xary and yary with the upper half of a circle, replacing their old contents. It
        ''' sweeps x from fCenter − fRadius to fCenter + fRadius in nPoints equal steps and returns
        ''' the number of points. nPoints intervals give nPoints + 1 points. A zero radius gives a
        ''' single point at the centre. A negative radius leaves both lists empty and returns 0.
        ''' </summary>
        Public Shared Function Digi_Mohr(ByVal fCenter As Double, ByVal fRadius As Double, ByVal nPoints As Double, _
                                         ByVal xary As List(Of Double), ByVal yary As List(Of Double)) As Integer
            xary.Clear()
            yary.Clear()

            Dim fStart, fEnd, fDeltaX, fX, fY As Double

            fEnd = fCenter + fRadius
            fStart = fCenter - fRadius
            ' Worked example: centre 180, radius 100 and 100 intervals give a step of 2, so x runs
            ' 80, 82, … 280.
            fDeltaX = (fEnd - fStart) / nPoints
            fX = fStart

            Do While fX <= fEnd
                ' The right end is given y = 0 exactly, so the half circle closes on the axis
                ' whatever rounding has built up in fX.
                If fX = fEnd Then
                    fY = 0
                Else
                    ' Math.Max keeps rounding just inside the ends from producing a tiny negative
                    ' argument, which would make Sqrt return NaN.
                    fY = Math.Sqrt(Math.Max(0.0, fRadius ^ 2 - (fX - fCenter) ^ 2))
                End If
                'error catch in case effective stress is too small
                If fY < 0 Then fY = 0

                xary.Add(fX)
                yary.Add(fY)
                If fX = fEnd Then Exit Do 'last point reached

                fX = fX + fDeltaX
                ' Repeated adding can land just past the end, so fX is clamped. That way the final
                ' point is always exactly fCenter + fRadius and the loop ends on it.
                If fX > fEnd Then fX = fEnd
            Loop

            ' The caller gets the point count, which is the same as the new length of both lists.
            Return xary.Count

        End Function

    End Class


End Namespace
