Option Explicit On

Imports System.Math
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAUtilities.Validator


Namespace SVSFEModels.Materials


    Partial Public Class MaterialFittingAndEstimation

        Partial Public Class ClassificationMethods

#Region " Soil Classification Methods "

            ''' <summary>
            ''' Returns the group name and sets strAbb to the group symbol. All passing fractions
            ''' and limits are fractions of 1, so 0.5 means 50%. Coarse soils (fPass200 under 0.5)
            ''' are split by fines: over 0.12 by plasticity only, 0.05 to 0.12 by gradation and
            ''' plasticity, and under 0.05 by gradation only. The result stays empty when no branch
            ''' assigns a name.
            ''' </summary>
            Private Shared Function Classify_USCS_ASTM(ByVal fPass200 As Double, ByVal fPass4 As Double, ByVal fD10 As Double, ByVal fD30 As Double, ByVal fD60 As Double,
                                                       ByVal fPlasticLimit As Double, ByVal fLiquidLimit As Double, ByRef strAbb As String, aClassification As Classification) As String
                Dim fP4_Sand As Double
                Dim fP4_Gravel As Double
                Dim Cc As Double
                Dim fPlasticityIndex As Double
                Dim fLimitOfLean As Double
                Dim fD60_10 As Double

                'test input data for invalid values ---
                Classify_USCS_ASTM = ""

                ' ErrorMsg is shared, and it is cleared on entry to every call, including the
                ' nested plasticity-only calls made from the coarse-grained branches.
                MaterialFittingAndEstimation.ErrorMsg.Clear()

                ' Negative fines are treated as zero, which sends the sample down the
                ' coarse-grained path.
                If fPass200 < 0 Then fPass200 = 0

                ' classify based on percent passing, p200 ---
                If fPass200 < 0.5 Then

                    ' less than 50% passing corresponds most closely with ASTM D2487-17, p. 7, Table 1

                    ' Group Symbol
                    '"GW", "GP", "GP-GM", "GW-GM" correspond with ASTM D2487-17, p. 7, Table 1 rows 5 - 8
                    '"GM", "GC", "GC-GM" correspond with ASTM D2487-17, p. 7, Table 1 rows 9 - 11

                    '"SW", "SP", "SM", "SC", "SC-SM"correspond with ASTM D2487-17, p. 7, Table 1 rows 12 - 21

                    ' compute p4_sand and p4_gravel ---
                    fP4_Sand = fPass4 - fPass200
                    ' This clamp keeps an fPass4 below fPass200 from making the sand fraction
                    ' negative. The gravel fraction on the next line is not clamped.
                    If fP4_Sand < 0 Then fP4_Sand = 0
                    fP4_Gravel = 1 - fPass4

                    ' Sand wins ties, so equal sand and gravel fractions go to the sand branch.
                    ' Example: fPass4 0.6 and fPass200 0.1 give sand 0.5 and gravel 0.4, so the
                    ' soil is a sand.
                    If fP4_Gravel > fP4_Sand Then
                        'gravel or gravel/sand; Group Symbol from ASTM D2487-17, p. 7, Table 1 rows 2

                        ' determine method used to obtain maximum density
                        If fPass200 > 0.12 Then
                            'classify gravels with more than 12% fines ---

                            ' no method; See ASTM D2487-17, p. 3, Para. 6.2.3, Note 1
                            ' returns Group Symbol from ASTM D2487-17, p. 7, Table 1 row 3 for clay and Group Symbol from ASTM D2487-17, p. 7, Table 1 row 4 for silt or organic fines
                            Classify_USCS_ASTM(1, 1, 1, 1, 1, fPlasticLimit, fLiquidLimit, strAbb, aClassification)

                            ' The nested call above passes 1 for every gradation value, which
                            ' forces the fine-grained branch. Only strAbb is used from it, and its
                            ' return value is dropped. For limits that are not NaN it always
                            ' leaves strAbb as CL, CL-ML, ML, CH or MH. Here CL-ML gets its own
                            ' dual symbol, while the 5-12% branches below fold it into the clay
                            ' case.
                            If strAbb = "ML" Or strAbb = "MH" Then
                                ' gravel, silty; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 9
                                strAbb = "GM"

                                ' determine weight of sand
                                If fP4_Sand < 0.15 Then
                                    Classify_USCS_ASTM = "Silty gravel"
                                Else
                                    Classify_USCS_ASTM = "Silty gravel with sand"
                                End If


                            ElseIf strAbb = "CL" Or strAbb = "CH" Then
                                ' gravel, clayey; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 10
                                strAbb = "GC"

                                ' determine weight of sand
                                If fP4_Sand < 0.15 Then
                                    Classify_USCS_ASTM = "Clayey gravel"
                                Else
                                    Classify_USCS_ASTM = "Clayey gravel with sand"
                                End If

                            ElseIf strAbb = "CL-ML" Then
                                ' gravel, silty and clayey; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 11
                                strAbb = "GC-GM"

                                ' determine weight of sand
                                If fP4_Sand < 0.15 Then
                                    Classify_USCS_ASTM = "Silty, clayey gravel"
                                Else
                                    Classify_USCS_ASTM = "Silty, clayey gravel with sand"
                                End If

                            End If


                        ElseIf fPass200 >= 0.05 Then
                            'classify gravels with at least 5% and not more than 12 fines ---

                            ' determine whether soil is well-graded (gw) or poorly graded (gp)
                            ' precompute D60/D10
                            fD60_10 = fD60 / fD10
                            ' D60/D10 is Cu. Double division never throws: a D10 of zero yields
                            ' infinity or NaN, which this check does not catch. Only a zero or
                            ' negative ratio is reported here.
                            If fD60_10 <= 0 Then
                                ErrorMsg.Add("Must have a valid Coefficient of Uniformity, Cu, to properly classify soil by USCS method")
                                Classify_USCS_ASTM = ""
                            End If

                            ' compute coefficient of gradation
                            Cc = (fD30 ^ 2) / (fD10 * fD60)
                            ' Cc = D30 squared / (D10 x D60). Example: D10 0.1, D30 0.3 and D60
                            ' 0.6 give Cu 6 and Cc 0.09 / 0.06 = 1.5, which is well graded for
                            ' both gravel and sand.
                            If Cc <= 0 Then
                                ErrorMsg.Add("Must have a valid Coefficient of Curvature, Cc, to properly classify soil by USCS method")
                                Classify_USCS_ASTM = ""
                            End If
                            If fD60_10 <= 0 Or Cc <= 0 Then Exit Function

                            ' no method; See ASTM D2487-17, p. 3, Para. 6.2.3, Note 1
                            ' returns Group Symbol from ASTM D2487-17, p. 7, Table 1 row 3 for clay and Group Symbol from ASTM D2487-17, p. 7, Table 1 row 4 for silt or organic fines
                            Classify_USCS_ASTM(1, 1, 1, 1, 1, fPlasticLimit, fLiquidLimit, strAbb, aClassification)
                            ' Gravel is well graded at Cu 4 or more with Cc from 1 to 3 inclusive.
                            ' Any NaN ratio fails these tests and falls to poorly graded.
                            If fD60_10 >= 4 And (Cc >= 1 And Cc <= 3) Then

                                ' gravel, well-graded (gw or gw-g?) Group Symbol from ASTM D2487-17, p. 7, Table 1 rows 5 - 7

                                If strAbb = "ML" Or strAbb = "MH" Then
                                    ' gravel, well-graded with silt; ; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 5
                                    strAbb = "GW-GM"

                                    ' determine weight of sand
                                    If fP4_Sand < 0.15 Then
                                        Classify_USCS_ASTM = "Well-graded gravel with silt"
                                    Else
                                        Classify_USCS_ASTM = "Well-graded gravel with silt and sand"
                                    End If


                                ElseIf strAbb = "CL" Or strAbb = "CH" Or strAbb = "CL-ML" Then
                                    ' gravel, well-graded with clay; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 6
                                    strAbb = "GW-GC"

                                    ' determine weight of sand
                                    If fP4_Sand < 0.15 Then
                                        Classify_USCS_ASTM = "Well-graded gravel with clay"
                                    Else
                                        Classify_USCS_ASTM = "Well-graded gravel with clay and sand"
                                    End If

                                End If


                            Else
                                'gravel, poorly graded (gp or gp-g?) Group Symbol from ASTM D2487-17, p. 7, Table 1 rows 7 - 8

                                ' no method; See ASTM D2487-17, p. 3, Para. 6.2.3, Note 1
                                ' returns Group Symbol from ASTM D2487-17, p. 7, Table 1 row 3 for clay and Group Symbol from ASTM D2487-17, p. 7, Table 1 row 4 for silt or organic fines
                                If strAbb = "ML" Or strAbb = "MH" Then
                                    ' gravel, poorly graded with silt; ; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 7
                                    strAbb = "GP-GM"
                                    ' find weight of sand
                                    If fP4_Sand < 0.15 Then
                                        Classify_USCS_ASTM = "Poorly-graded gravel with silt"
                                    Else
                                        Classify_USCS_ASTM = "Poorly-graded gravel with silt and sand"
                                    End If

                                ElseIf strAbb = "CL" Or strAbb = "CH" Or strAbb = "CL-ML" Then
                                    ' gravel, poorly graded with clay; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 8
                                    strAbb = "GP-GC"
                                    ' find weight of sand
                                    If fP4_Sand < 0.15 Then
                                        Classify_USCS_ASTM = "Poorly-graded gravel with clay"
                                    Else
                                        Classify_USCS_ASTM = "Poorly-graded gravel with clay and sand"
                                    End If

                                End If

                            End If

                        ElseIf fPass200 < 0.05 Then
                            'gravels with not more than 5% fines

                            ' determine whether soil is well-graded (gw) or poorly graded (gp)
                            ' compute coefficient of uniformity
                            fD60_10 = fD60 / fD10
                            If fD60_10 <= 0 Then
                                ErrorMsg.Add("Must have a valid Coefficient of Uniformity, Cu, to properly classify soil by USCS method")
                                Classify_USCS_ASTM = ""
                            End If

                            ' compute coefficient of gradation
                            Cc = (fD30 ^ 2) / (fD10 * fD60)
                            If Cc <= 0 Then
                                ErrorMsg.Add("Must have a valid Coefficient of Curvature, Cc, to properly classify soil by USCS method")
                                Classify_USCS_ASTM = ""
                            End If
                            If fD60_10 <= 0 Or Cc <= 0 Then Exit Function

                            ' Fines under 0.05 skip the plasticity call, so the symbol depends on
                            ' gradation alone.
                            If fD60_10 >= 4 And (Cc >= 1 And Cc <= 3) Then
                                ' gravel, well-graded; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 1
                                strAbb = "GW"
                                If fP4_Sand < 0.15 Then
                                    Classify_USCS_ASTM = "Well-graded gravel"
                                Else
                                    Classify_USCS_ASTM = "Well-graded gravel with sand"
                                End If

                            Else
                                ' gravel, poorly graded; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 2
                                strAbb = "GP"
                                If fP4_Sand < 0.15 Then
                                    Classify_USCS_ASTM = "Poorly-graded gravel"
                                Else
                                    Classify_USCS_ASTM = "Poorly-graded gravel with sand"
                                End If
                            End If

                        End If


                    ElseIf fP4_Sand >= fP4_Gravel Then
                        'sand or  sand with gravel; Group Symbol from ASTM D2487-17, p. 7, Table 1 rows 14

                        ' determine method used to obtain maximum density
                        If fPass200 > 0.12 Then
                            'classify sands with more than 12% fines ---

                            ' classify with plasticity chart; see ASTM D 2487, figure 2
                            ' returns Group Symbol from ASTM D2487-17, p. 7, Table 1 row 15 for clay and Group Symbol from ASTM D2487-17, p. 7, Table 1 row 16 for silt or organic fines
                            Classify_USCS_ASTM(1, 1, 1, 1, 1, fPlasticLimit, fLiquidLimit, strAbb, aClassification)

                            ' As in the gravel case, CL-ML maps to its own dual symbol, SC-SM,
                            ' here.
                            If strAbb = "ML" Or strAbb = "MH" Then
                                ' sand, silty; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 19
                                strAbb = "SM"

                                ' find weight of gravel
                                If fP4_Gravel < 0.15 Then
                                    Classify_USCS_ASTM = "Silty sand"
                                Else
                                    Classify_USCS_ASTM = "Silty sand with gravel"
                                End If

                            ElseIf strAbb = "CL" Or strAbb = "CH" Then
                                ' sand, clayey; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 20
                                strAbb = "SC"

                                ' find weight of gravel
                                If fP4_Gravel < 0.15 Then
                                    Classify_USCS_ASTM = "Clayey sand"
                                Else
                                    Classify_USCS_ASTM = "Clayey sand with gravel"
                                End If

                            ElseIf strAbb = "CL-ML" Then
                                ' sand, silty and clayey; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 21
                                strAbb = "SC-SM"

                                ' find weight of gravel
                                If fP4_Gravel < 0.15 Then
                                    Classify_USCS_ASTM = "Silty, clayey sand"
                                Else
                                    Classify_USCS_ASTM = "Silty, clayey sand with gravel"
                                End If

                            End If


                        ElseIf fPass200 >= 0.05 Then
                            'classify soils with at least 5% and not more than 12% fines ---

                            ' determine whether soil is well-graded (sw) or poorly graded (sp)
                            ' compute coefficient of uniformity
                            fD60_10 = fD60 / fD10
                            If fD60_10 <= 0 Then
                                ErrorMsg.Add("Must have a valid Coefficient of Uniformity, Cu, to properly classify soil by USCS method")
                                Classify_USCS_ASTM = ""
                            End If

                            ' compute coefficient of gradation
                            Cc = (fD30 ^ 2) / (fD10 * fD60)
                            If Cc <= 0 Then
                                ErrorMsg.Add("Must have a valid Coefficient of Curvature, Cc, to properly classify soil by USCS method")
                                Classify_USCS_ASTM = ""
                            End If
                            If fD60_10 <= 0 Or Cc <= 0 Then Exit Function
                            ' This nested call runs after Cu and Cc are computed. In these 5-12%
                            ' branches CL-ML takes the clay symbol (SW-SC or SP-SC), not a silty
                            ' one.
                            Classify_USCS_ASTM(1, 1, 1, 1, 1, fPlasticLimit, fLiquidLimit, strAbb, aClassification)
                            ' Sand needs Cu of 6 or more, stricter than the 4 used for gravel; the
                            ' Cc bounds are the same.
                            If fD60_10 >= 6 And (Cc >= 1 And 3 >= Cc) Then

                                'classify with plasticity chart; see ASTM D2487-17, p. 7, Table 1 rows 12 - 14
                                If strAbb = "ML" Or strAbb = "MH" Then
                                    ' sand, well graded with silt; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 12
                                    strAbb = "SW-SM"

                                    ' find weight of gravel
                                    If fP4_Gravel < 0.15 Then
                                        Classify_USCS_ASTM = "Well-graded sand with silt"
                                    Else
                                        Classify_USCS_ASTM = "Well-graded sand with silt and gravel"
                                    End If

                                ElseIf strAbb = "CL" Or strAbb = "CH" Or strAbb = "CL-ML" Then
                                    ' sand, well-graded with clay; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 13
                                    strAbb = "SW-SC"

                                    ' find weight of gravel
                                    If fP4_Gravel < 0.15 Then
                                        Classify_USCS_ASTM = "Well-graded sand with clay"
                                    Else
                                        Classify_USCS_ASTM = "Well-graded sand with clay and gravel"
                                    End If

                                End If

                            Else

                                'classify with plasticity chart; see ASTM D2487-17, p. 7, Table 1 rows 15 - 17
                                If strAbb = "ML" Or strAbb = "MH" Then
                                    ' sand, poorly graded with silt; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 15
                                    strAbb = "SP-SM"

                                    ' find weight of gravel
                                    If fP4_Gravel < 0.15 Then
                                        Classify_USCS_ASTM = "Poorly-graded sand with silt"
                                    Else
                                        Classify_USCS_ASTM = "Poorly-graded sand with silt and gravel"
                                    End If

                                ElseIf strAbb = "CL" Or strAbb = "CH" Or strAbb = "CL-ML" Then
                                    ' sand, poorly graded with clay; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 16
                                    strAbb = "SP-SC"

                                    ' find weight of gravel
                                    If fP4_Gravel < 0.15 Then
                                        Classify_USCS_ASTM = "Poorly-graded sand with clay"
                                    Else
                                        Classify_USCS_ASTM = "Poorly-graded sand with clay and gravel"
                                    End If

                                End If

                            End If

                        ElseIf fPass200 < 0.05 Then
                            ' classify soils with not more than 5% fines ---

                            ' determine whether soil is well-graded (sw) or poorly graded (sp)	
                            ' compute coefficient of uniformity
                            fD60_10 = fD60 / fD10

                            If fD60_10 <= 0 Then
                                ErrorMsg.Add("Must have a valid Coefficient of Uniformity, Cu, to properly classify soil by USCS method")
                                Classify_USCS_ASTM = ""
                            End If

                            ' compute coefficient of gradation
                            Cc = (fD30 ^ 2) / (fD10 * fD60)
                            If Cc <= 0 Then
                                ErrorMsg.Add("Must have a valid Coefficient of Curvature, Cc, to properly classify soil by USCS method")
                                Classify_USCS_ASTM = ""
                            End If
                            If fD60_10 <= 0 Or Cc <= 0 Then Exit Function

                            If (fD60_10 >= 6 And (Cc >= 1 And Cc <= 3)) Then
                                ' sand, well-graded; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 11
                                strAbb = "SW"
                                ' find weight of gravel
                                If fP4_Gravel < 0.15 Then
                                    Classify_USCS_ASTM = "Well-graded sand"
                                Else
                                    Classify_USCS_ASTM = "Well-graded sand with gravel"
                                End If


                            Else
                                ' sand, poorly graded; Group Symbol from ASTM D2487-17, p. 7, Table 1 row 18
                                strAbb = "SP"

                                ' find weight of gravel
                                If fP4_Gravel < 0.15 Then
                                    Classify_USCS_ASTM = "Poorly graded sand"
                                Else
                                    Classify_USCS_ASTM = "Poorly graded sand with gravel"
                                End If

                            End If

                        End If

                    End If


                Else
                    'fPass200 >= .5; Group Symbol from ASTM D2487-17, p. 7, Table 1 rows 24 - 31

                    ' compute p4_sand and p4_gravel ---
                    fP4_Sand = fPass4 - fPass200
                    If fP4_Sand < 0 Then fP4_Sand = 0
                    fP4_Gravel = 1 - fPass4

                    ' PI is read from aClassification after Calculate_PlasticityIndex.
                    ' fPlasticLimit is not used directly anywhere in this method.
                    aClassification.Calculate_PlasticityIndex()
                    fPlasticityIndex = aClassification.Plasticity_Index.Value


                    ' At LL 0.2 or below the limit is 0, so any non-negative PI meets the "at or
                    ' above" tests and only the PI ranges decide.
                    If fLiquidLimit > 0.2 Then
                        ' A PI at or above this limit counts as clay; below it counts as silt.
                        ' Example: LL 0.40 gives 0.7375 x 0.20 = 0.1475, so PI 0.15 is CL and PI
                        ' 0.12 is ML.
                        fLimitOfLean = 0.7374999999999999 * (fLiquidLimit - 0.2)
                    Else
                        fLimitOfLean = 0.0
                    End If


                    'check for invalid liquid limits (< 20) and classify with plasticity chart, fig 2, ASTM D2487-17, p. 8
                    If fLiquidLimit < 0.5 Or fPlasticityIndex = 0 Then
                        ' This is reached when LL is below 0.5 or PI is exactly 0, so a zero PI is
                        ' classed here even with a high LL. 0.07F and 0.04F are Single literals
                        ' widened to Double, so the boundaries sit slightly off 0.07 and 0.04. A
                        ' PI of exactly 0.07 is not above 0.07F and goes on to the CL-ML test.
                        If fPlasticityIndex > 0.07F And fPlasticityIndex >= fLimitOfLean Then
                            strAbb = "CL"
                            ' 1 - fPass200 is the coarse fraction. Under 0.15 gives the plain
                            ' name, 0.15 to under 0.3 adds "with sand" or "with gravel", and 0.3 and up
                            ' makes the name "sandy" or "gravelly".
                            If 1 - fPass200 < 0.3 Then
                                If 1 - fPass200 < 0.15 Then
                                    Classify_USCS_ASTM = "Lean clay"
                                ElseIf 1 - fPass200 >= 0.15 And 1 - fPass200 < 0.3 Then
                                    ' Equal sand and gravel fractions name the soil "with sand".
                                    If fP4_Sand >= fP4_Gravel Then
                                        Classify_USCS_ASTM = "Lean clay with sand"
                                    ElseIf fP4_Sand < fP4_Gravel Then
                                        Classify_USCS_ASTM = "Lean clay with gravel"
                                    End If
                                End If
                            ElseIf 1 - fPass200 >= 0.3 Then
                                If fP4_Sand >= fP4_Gravel Then
                                    If fP4_Gravel < 0.15 Then
                                        Classify_USCS_ASTM = "Sandy lean clay"
                                    ElseIf fP4_Gravel >= 0.15 Then
                                        Classify_USCS_ASTM = "Sandy lean clay with gravel"
                                    End If
                                ElseIf fP4_Sand < fP4_Gravel Then
                                    If fP4_Sand < 0.15 Then
                                        Classify_USCS_ASTM = "Gravelly lean clay"
                                    ElseIf fP4_Sand >= 0.15 Then
                                        Classify_USCS_ASTM = "Gravelly lean clay with sand"
                                    End If
                                End If
                            End If

                        ElseIf fPlasticityIndex >= 0.04F And fPlasticityIndex <= 0.07F And fPlasticityIndex >= fLimitOfLean Then
                            ' This needs a PI from 0.04 to 0.07 and at or above the lean limit. A
                            ' PI in that range but below the limit falls through to ML.
                            strAbb = "CL-ML"
                            If 1 - fPass200 < 0.3 Then
                                If 1 - fPass200 < 0.15 Then
                                    Classify_USCS_ASTM = "Silty clay"
                                ElseIf 1 - fPass200 >= 0.15 And 1 - fPass200 < 0.3 Then
                                    If fP4_Sand >= fP4_Gravel Then
                                        Classify_USCS_ASTM = "Silty clay with sand"
                                    Else
                                        Classify_USCS_ASTM = "Silty clay with gravel"
                                    End If
                                End If
                            ElseIf 1 - fPass200 >= 0.3 Then
                                If fP4_Sand >= fP4_Gravel Then
                                    If fP4_Gravel < 0.15 Then
                                        Classify_USCS_ASTM = "Sandy silty clay"
                                    Else
                                        Classify_USCS_ASTM = "Sandy silty clay with gravel"
                                    End If
                                ElseIf fP4_Sand < 0.15 Then
                                    Classify_USCS_ASTM = "Gravelly silty clay"
                                Else
                                    Classify_USCS_ASTM = "Gravelly silty clay with sand"
                                End If
                            End If

                        ElseIf fPlasticityIndex < 0.04F Or fPlasticityIndex < fLimitOfLean Then
                            ' This also catches a PI above 0.07 that lies below the lean limit, so
                            ' a low-LL soil with a high PI under the limit is still a silt.
                            strAbb = "ML"
                            If 1 - fPass200 < 0.3 Then
                                If 1 - fPass200 < 0.15 Then
                                    Classify_USCS_ASTM = "Silt"
                                ElseIf 1 - fPass200 >= 0.15 And 1 - fPass200 < 0.3 Then
                                    If fP4_Sand >= fP4_Gravel Then
                                        Classify_USCS_ASTM = "Silt with sand"
                                    Else
                                        Classify_USCS_ASTM = "Silt with gravel"
                                    End If
                                End If
                            Else
                                If fP4_Sand >= fP4_Gravel Then
                                    If fP4_Gravel < 0.15 Then
                                        Classify_USCS_ASTM = "Sandy silt"
                                    Else
                                        Classify_USCS_ASTM = "Sandy silt with gravel"
                                    End If
                                Else
                                    If fP4_Sand < 0.15 Then
                                        Classify_USCS_ASTM = "Gravelly silt"
                                    Else
                                        Classify_USCS_ASTM = "Gravelly silt with sand"
                                    End If
                                End If
                            End If
                        End If

                    ElseIf fLiquidLimit >= 0.5 Then
                        'rev,4/19/93,
                        If fPlasticityIndex >= fLimitOfLean Then
                            ' Only LL of 0.5 or more with a nonzero PI gets here. CH versus MH
                            ' depends on the lean limit alone, with no minimum PI.
                            strAbb = "CH"
                            If 1 - fPass200 < 0.3 Then
                                If 1 - fPass200 < 0.15 Then
                                    Classify_USCS_ASTM = "Fat clay"
                                ElseIf 1 - fPass200 >= 0.15 And 1 - fPass200 < 0.3 Then
                                    If fP4_Sand >= fP4_Gravel Then
                                        Classify_USCS_ASTM = "Fat clay with sand"
                                    Else
                                        Classify_USCS_ASTM = "Fat clay with gravel"
                                    End If
                                End If
                            ElseIf 1 - fPass200 >= 0.3 Then
                                If fP4_Sand >= fP4_Gravel Then
                                    If fP4_Gravel < 0.15 Then
                                        Classify_USCS_ASTM = "Sandy fat clay"
                                    Else
                                        Classify_USCS_ASTM = "Sandy fat clay with gravel"
                                    End If
                                ElseIf fP4_Sand < 0.15 Then
                                    Classify_USCS_ASTM = "Gravelly fat clay"
                                Else
                                    Classify_USCS_ASTM = "Gravelly fat clay with sand"
                                End If
                            End If
                        ElseIf fPlasticityIndex < fLimitOfLean Then
                            strAbb = "MH"
                            If 1 - fPass200 < 0.3 Then
                                If 1 - fPass200 < 0.15 Then
                                    Classify_USCS_ASTM = "Elastic silt"
                                ElseIf 1 - fPass200 >= 0.15 And 1 - fPass200 < 0.3 Then
                                    If fP4_Sand >= fP4_Gravel Then
                                        Classify_USCS_ASTM = "Elastic silt with sand"
                                    Else
                                        Classify_USCS_ASTM = "Elastic silt with gravel"
                                    End If
                                End If
                            ElseIf 1 - fPass200 >= 0.3 Then
                                If fP4_Sand >= fP4_Gravel Then
                                    If fP4_Gravel < 0.15 Then
                                        Classify_USCS_ASTM = "Sandy elastic silt"
                                    Else
                                        Classify_USCS_ASTM = "Sandy elastic silt with gravel"
                                    End If
                                ElseIf fP4_Sand < 0.15 Then
                                    Classify_USCS_ASTM = "Gravelly elastic silt"
                                Else
                                    Classify_USCS_ASTM = "Gravelly elastic silt with sand"
                                End If
                            End If
                        End If

                    End If

                End If

            End Function

            ''' <summary>
            ''' Sets USDA_Texture and USDA_Classified on oneSoil.Classification from the USDA clay,
            ''' sand and silt percentages. It does nothing when oneSoil, its GrainsizeDistribution
            ''' or its Classification is Nothing.
            ''' </summary>
            Public Shared Sub USDA_Classify(ByVal oneSoil As OneSoil)
                'Values should be between 0 and 100

                If oneSoil Is Nothing Then Exit Sub
                If oneSoil.GrainsizeDistribution Is Nothing Then Exit Sub

                If oneSoil.Classification Is Nothing Then Exit Sub

                ' In the code, column 0 is the lowest clay percent of a row and column 2 the
                ' highest. Columns 1 and 3 are the sand percent on the row's boundary line at
                ' those two clay values. Only rows 0 to 16 and columns 0 to 3 are filled.
                Dim inPointsX(20, 4) As Double

                Dim i As Integer
                Dim terminal_CEC As Double
                Dim cecAtBoundary As Double
                Dim pct_Clay As Double
                Dim pct_Sand As Double
                Dim pct_Silt As Double
                Dim pctClay As Double
                Dim pctSand As Double

                pct_Clay = oneSoil.GrainsizeDistribution.USDA_Percent_Clay
                pct_Sand = oneSoil.GrainsizeDistribution.USDA_Percent_Sand
                pct_Silt = oneSoil.GrainsizeDistribution.USDA_Percent_Silt

                ' The reset comes after the null checks, so the exits for invalid or negative
                ' percentages leave the texture empty and USDA_Classified False.
                oneSoil.Classification.USDA_Texture = ""
                oneSoil.Classification.USDA_Classified = False

                If Not IsValidDouble(pct_Clay) OrElse Not IsValidDouble(pct_Sand) OrElse Not IsValidDouble(pct_Silt) Then Exit Sub
                If pct_Clay < 0.0 OrElse pct_Sand < 0.0 OrElse pct_Silt < 0.0 Then Exit Sub

                ' Clay and sand are rescaled to a percent of clay+sand+silt, so the inputs may be
                ' fractions or percentages. Example: 0.2, 0.3 and 0.5 give clay 20 and sand 30. A
                ' zero total gives NaN, every comparison below fails, and the soil stays
                ' unclassified.
                pctClay = pct_Clay / (pct_Sand + pct_Silt + pct_Clay) * 100.0
                pctSand = pct_Sand / (pct_Sand + pct_Silt + pct_Clay) * 100.0

                '------------------------------------------------------------------------
                ' USDA soil texture array (number of points in each list)

                ' Sand 				4
                ' Loamy Sand 		4
                ' Sandy Loam 		6
                ' Loam 				4
                ' Silt Loam 		4
                ' Silt 				3
                ' Sandy Clay Loam 	4
                ' Clay Loam 		4
                ' Silty Clay Loam 	4
                ' Sandy Clay 		3
                ' Silty Clay 		3
                ' Clay 				5

                '------------------------------------------------------------------------
                ' USDA texture array definitions
                '                 SOIL TEXTURE            x-axis                       y-axis      
                '                                    % Clay     % Silt      Max Silt          Min Clay Silt 
                inPointsX(0, 0) = 0.0
                ' Row 0 is the line where clay + sand = 100: sand 100 at clay 0 and sand 0 at clay
                ' 100.
                inPointsX(0, 1) = 100.0
                inPointsX(0, 2) = 100.0
                inPointsX(0, 3) = 0.0
                'Sand                              % clay+%silt < 15  not applicable
                inPointsX(1, 0) = 0.0
                inPointsX(1, 1) = 85.0
                inPointsX(1, 2) = 10.0
                inPointsX(1, 3) = 90.0
                'Loamy Sand                        % clay+%silt < 15  not applicable
                inPointsX(2, 0) = 0.0
                inPointsX(2, 1) = 69.0
                inPointsX(2, 2) = 15.0
                inPointsX(2, 3) = 85.0
                'Sandy Loam                        % clay+%silt < 15  not applicable
                inPointsX(3, 0) = 0.0
                inPointsX(3, 1) = 49.0
                inPointsX(3, 2) = 8.0
                inPointsX(3, 3) = 41.0
                'Loam                              
                inPointsX(4, 0) = 8.0
                inPointsX(4, 1) = 51.0
                inPointsX(4, 2) = 20.0
                inPointsX(4, 3) = 51.0
                'Silt Loam                         
                inPointsX(5, 0) = 20.0
                inPointsX(5, 1) = 51.0
                inPointsX(5, 2) = 28.0
                inPointsX(5, 3) = 45.0
                'Silt                              
                inPointsX(6, 0) = 28.0
                inPointsX(6, 1) = 45.0
                inPointsX(6, 2) = 35.0
                inPointsX(6, 3) = 45.0
                'Silt                              
                inPointsX(7, 0) = 35.0
                inPointsX(7, 1) = 45.0
                inPointsX(7, 2) = 55.0
                inPointsX(7, 3) = 45.0
                'Sandy Clay Loam                   
                inPointsX(8, 0) = 8.0
                inPointsX(8, 1) = 41.0
                inPointsX(8, 2) = 28.0
                inPointsX(8, 3) = 23.0
                'Clay Loam                         
                inPointsX(9, 0) = 28.0
                inPointsX(9, 1) = 19.0
                inPointsX(9, 2) = 40.0
                inPointsX(9, 3) = 19.0
                'Silty Clay Loam                   
                inPointsX(10, 0) = 40.0
                inPointsX(10, 1) = 19.0
                inPointsX(10, 2) = 59.0
                inPointsX(10, 3) = 0.0
                'Clay                             
                inPointsX(11, 0) = 59.0
                inPointsX(11, 1) = 0.0
                inPointsX(11, 2) = 100.0
                inPointsX(11, 3) = 0.0
                'Clay                              % if clay >= 40% then silt < 40% silt
                inPointsX(12, 0) = 40.0
                inPointsX(12, 1) = 0.0
                inPointsX(12, 2) = 59.0
                inPointsX(12, 3) = 0.0
                'Silty Clay                        if silt is high they probably
                inPointsX(13, 0) = 28.0
                inPointsX(13, 1) = 0.0
                inPointsX(13, 2) = 40.0
                inPointsX(13, 3) = 0.0
                'Sandy Clay                        all form a ribbon
                inPointsX(14, 0) = 0.0
                inPointsX(14, 1) = 20.0
                inPointsX(14, 2) = 12.0
                inPointsX(14, 3) = 8.0
                'Sandy Loam                        % clay+%silt < 15  not applicable
                inPointsX(15, 0) = 12.0
                inPointsX(15, 1) = 0.0
                inPointsX(15, 2) = 28.0
                inPointsX(15, 3) = 0.0
                'Loam                              % silt+%clay < 28% is not applicable % can have sand but not silt silt with 47 sand and 5% clay
                inPointsX(16, 0) = 0.0
                inPointsX(16, 1) = 0.0
                inPointsX(16, 2) = 12.0
                inPointsX(16, 3) = 0.0

                '------------------------------------------------------------------------
                ' find specified soil texture

                For i = 0 To 16
                    If pctClay >= inPointsX(i, 0) And pctClay <= inPointsX(i, 2) Then
                        ' This is the slope of the sand boundary across the row's clay range.
                        ' Column 2 must differ from column 0, or the slope becomes infinite or
                        ' NaN.
                        terminal_CEC = CDbl((inPointsX(i, 3) - inPointsX(i, 1)) / (inPointsX(i, 2) - inPointsX(i, 0)))
                        ' This is the sand value on the boundary at this clay value. Example: clay
                        ' 10, sand 70, silt 20. Rows 1 and 2 give boundaries 90 and about 79.7,
                        ' and row 3 does not cover clay 10. Row 4 (clay 8 to 20, flat at 51)
                        ' matches, giving Sandy Loam.
                        cecAtBoundary = CDbl(inPointsX(i, 1) + terminal_CEC * (pctClay - inPointsX(i, 0)))
                        If i = 0 Then
                            ' Row 0 only rejects points beyond the clay + sand = 100 line and
                            ' never assigns a texture. The sub then returns with the texture empty
                            ' and USDA_Classified False.
                            If pctSand > cecAtBoundary Then Exit Sub
                        Else
                            ' Rows are tried in order from 1 to 16. The first row whose clay range
                            ' holds the point and whose boundary the sand meets or exceeds wins,
                            ' so reordering rows changes the result.
                            If pctSand >= cecAtBoundary Then
                                ' The name is chosen here by row index alone.
                                Select Case i
                                    Case 0
                                        oneSoil.Classification.USDA_Texture = ""
                                    Case 1
                                        oneSoil.Classification.USDA_Texture = "Sand"
                                    Case 2
                                        oneSoil.Classification.USDA_Texture = "Loamy Sand"
                                    Case 3
                                        oneSoil.Classification.USDA_Texture = "Sandy Loam"
                                    Case 4
                                        oneSoil.Classification.USDA_Texture = "Sandy Loam"
                                    Case 5
                                        oneSoil.Classification.USDA_Texture = "Sandy Clay Loam"
                                    Case 6
                                        oneSoil.Classification.USDA_Texture = "Sandy Clay Loam"
                                    Case 7
                                        oneSoil.Classification.USDA_Texture = "Sandy Clay"
                                    Case 8
                                        oneSoil.Classification.USDA_Texture = "Loam"
                                    Case 9
                                        oneSoil.Classification.USDA_Texture = "Clay Loam"
                                    Case 10
                                        oneSoil.Classification.USDA_Texture = "Clay"
                                    Case 11
                                        oneSoil.Classification.USDA_Texture = "Clay"
                                    Case 12
                                        oneSoil.Classification.USDA_Texture = "Silty Clay"
                                    Case 13
                                        oneSoil.Classification.USDA_Texture = "Silty Clay Loam"
                                    Case 14
                                        oneSoil.Classification.USDA_Texture = "Silt Loam"
                                    Case 15
                                        oneSoil.Classification.USDA_Texture = "Silt Loam"
                                    Case 16
                                        oneSoil.Classification.USDA_Texture = "Silt"
                                End Select
                                ' Every case from 1 to 16 sets a non-empty name, so the first
                                ' match ends the loop.
                                If Len(oneSoil.Classification.USDA_Texture) > 0 Then Exit For
                            End If
                        End If
                    End If
                Next i

                ' This is True only when some row matched. A point below every boundary leaves it
                ' False.
                oneSoil.Classification.USDA_Classified = (oneSoil.Classification.USDA_Texture <> "")

            End Sub

#End Region

        End Class
    End Class

End Namespace
