' Assigns an AASHTO soil group, a texture label and a group index to one soil record. It works
' from the liquid and plastic limits and from the fractions passing three sieves, all taken as
' fractions from 0 to 1 rather than percents. Results are written into the soil's Classification
' object, and nothing is returned. Soils with at least 0.36 passing #200 go through the A-4 to A-7
' checks, and the rest go through the A-1 to A-3 checks in table order. The group index is then
' computed for whichever group was set.
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials
    Partial Public Class MaterialFittingAndEstimation
        Partial Public Class ClassificationMethods
            ''' <summary>
            ''' Classifies soil into AASHTO categories and types
            ''' </summary>
            ''' <param name="oneSoil">The soil analysis object</param>
            Public Shared Sub AASHTO_Classify(ByVal oneSoil As OneSoil)
                ' Any missing object or unvalidated grain-size data exits before the outputs are
                ' reset, so values from an earlier call stay in place.
                If oneSoil Is Nothing OrElse oneSoil.Classification Is Nothing OrElse oneSoil.GrainsizeDistribution Is Nothing OrElse Not oneSoil.GrainsizeDistribution.IsAASHTOPercentageValidated Then
                    Return
                End If
                ' Bad limits also exit silently, with no error message and with the old outputs
                ' kept.
                If Not Validator.IsValidDouble(oneSoil.Classification.Liquid_Limit) OrElse Not Validator.IsValidDouble(oneSoil.Classification.Plastic_Limit) Then
                    Return
                End If
                ' This must run before the first Plasticity_Index read below, so that every branch
                ' and the group index use the value it sets.
                oneSoil.Classification.Calculate_PlasticityIndex()
                ' Rounding to two decimals means the thresholds compare rounded values. Because
                ' P200 is rounded, no value can fall between the 0.35 coarse limit and the 0.36
                ' fine limit. For example, 0.3549 becomes 0.35 and is treated as coarse.
                Dim P10 = Math.Round(oneSoil.Classification.AASHTO_Pass10(oneSoil.GrainsizeDistribution), 2)
                Dim P40 = Math.Round(oneSoil.Classification.AASHTO_Pass40(oneSoil.GrainsizeDistribution, oneSoil.SoilUnit), 2)
                Dim P200 = Math.Round(oneSoil.Classification.AASHTO_Pass200(oneSoil.GrainsizeDistribution), 2)

                ' The defaults are written before the P200 check. A soil that fails that check, or
                ' that matches no branch, is left as "No Classification", "N/A" and not
                ' classified.
                oneSoil.Classification.AASHTO_Texture = "No Classification"
                oneSoil.Classification.AASHTO_Classified = False
                oneSoil.Classification.AASHTO_SoilGroup = "N/A"
                ' Written as Not P200 > 0.0 so that zero, negative values and NaN all take this
                ' path. Returning here also leaves AASHTO_GroupIndex untouched.
                If Not P200 > 0.0 Then
                    ErrorMsg.Add("AASHTO: Must have a valid passing #200 data!")
                    Return
                End If

                If P200 >= 0.36 Then ' Soil-Group A-4 to A-7
                    ' A-4b needs all four conditions: P200 above 0.5, silt above 0.5, LL below 0.4
                    ' and PI below 0.1. If any one fails, the soil falls through to the general
                    ' checks.
                    If P200 > 0.5 AndAlso oneSoil.GrainsizeDistribution.AASHTO_Percent_Silt > 0.5 AndAlso oneSoil.Classification.Liquid_Limit < 0.4 Then
                        If oneSoil.Classification.Plasticity_Index < 0.1 Then
                            oneSoil.Classification.AASHTO_Texture = "Silty soils"
                            oneSoil.Classification.AASHTO_SoilGroup = "A-4b"
                            oneSoil.Classification.AASHTO_Classified = True
                        End If
                    End If
                    ' If PI is below 0.11, LL is below 0.41 and silt is 0.5 or more, and A-4b was
                    ' missed, this block assigns nothing.
                    If Not oneSoil.Classification.AASHTO_Classified Then
                        If oneSoil.Classification.Plasticity_Index < 0.11 Then
                            If oneSoil.Classification.Liquid_Limit < 0.41 Then
                                If oneSoil.GrainsizeDistribution.AASHTO_Percent_Silt < 0.5 Then
                                    oneSoil.Classification.AASHTO_Texture = "Silty soils"
                                    oneSoil.Classification.AASHTO_SoilGroup = "A-4a"
                                    oneSoil.Classification.AASHTO_Classified = True
                                End If
                            Else
                                oneSoil.Classification.AASHTO_Texture = "Silty soils"
                                oneSoil.Classification.AASHTO_SoilGroup = "A-5"
                                oneSoil.Classification.AASHTO_Classified = True
                            End If
                        ElseIf oneSoil.Classification.Plasticity_Index >= 0.11 AndAlso oneSoil.Classification.Plasticity_Index < 0.16 AndAlso oneSoil.Classification.Liquid_Limit <= 0.4 Then
                            oneSoil.Classification.AASHTO_Texture = "Clayey soils"
                            oneSoil.Classification.AASHTO_SoilGroup = "A-6a"
                            oneSoil.Classification.AASHTO_Classified = True
                        ElseIf oneSoil.Classification.Plasticity_Index >= 0.16 AndAlso oneSoil.Classification.Liquid_Limit <= 0.4 Then
                            oneSoil.Classification.AASHTO_Texture = "Clayey soils"
                            oneSoil.Classification.AASHTO_SoilGroup = "A-6b"
                            oneSoil.Classification.AASHTO_Classified = True
                        End If
                        ' A-7 takes a liquid limit above 0.4 with PI of 0.11 or more.
                        If oneSoil.Classification.Liquid_Limit > 0.4 AndAlso oneSoil.Classification.Plasticity_Index >= 0.11 Then
                            ' A-7-5 and A-7-6 are split by PI against LL minus 0.3. With LL 0.5, a
                            ' PI of 0.18 is at most 0.2 and gives A-7-5, while a PI of 0.25 gives
                            ' A-7-6.
                            If oneSoil.Classification.Plasticity_Index <= oneSoil.Classification.Liquid_Limit - 0.3 Then
                                oneSoil.Classification.AASHTO_Texture = "Clayey soils"
                                oneSoil.Classification.AASHTO_SoilGroup = "A-7-5"
                                oneSoil.Classification.AASHTO_Classified = True
                            Else
                                oneSoil.Classification.AASHTO_Texture = "Clayey soils"
                                oneSoil.Classification.AASHTO_SoilGroup = "A-7-6"
                                oneSoil.Classification.AASHTO_Classified = True
                            End If
                        End If
                    End If

                Else ' Soil-Group A-1 to A-3
                    ' The table is read left to right: the first matching group is kept and the
                    ' blocks after it are skipped.
                    If P10 <= 0.5 AndAlso P40 <= 0.3 AndAlso P200 <= 0.15 AndAlso oneSoil.Classification.Plasticity_Index <= 0.06 Then
                        ' A-1a is the strictest coarse group, so it is tested first. Every later
                        ' block also checks AASHTO_Classified, so it cannot overwrite A-1a.
                        oneSoil.Classification.AASHTO_Texture = "Stone fragments, gravel and sand"
                        oneSoil.Classification.AASHTO_SoilGroup = "A-1a"
                        oneSoil.Classification.AASHTO_Classified = True
                    End If
                    If Not oneSoil.Classification.AASHTO_Classified AndAlso P40 <= 0.5 AndAlso P200 <= 0.25 AndAlso oneSoil.Classification.Plasticity_Index <= 0.06 Then
                        oneSoil.Classification.AASHTO_Texture = "Stone fragments, gravel and sand"
                        oneSoil.Classification.AASHTO_SoilGroup = "A-1b"
                        oneSoil.Classification.AASHTO_Classified = True
                    End If
                    ' A-3 has no plasticity condition. It only requires fine sand, meaning P40
                    ' above 0.5, with almost no fines, meaning P200 at most 0.1.
                    If Not oneSoil.Classification.AASHTO_Classified AndAlso P40 > 0.5 AndAlso P200 <= 0.1 Then
                        oneSoil.Classification.AASHTO_Texture = "Fine sand"
                        oneSoil.Classification.AASHTO_SoilGroup = "A-3"
                        oneSoil.Classification.AASHTO_Classified = True
                    End If
                    If Not oneSoil.Classification.AASHTO_Classified AndAlso P200 <= 0.35 AndAlso oneSoil.Classification.Plasticity_Index <= 0.06 Then
                        ' Take P10 0.9, P40 0.6 and P200 0.2 with a PI of 0.06 or less. A-1a fails
                        ' on P10, A-1b fails on P40 and A-3 fails on P200. The sum here is 1.7,
                        ' which is at least 0.5, so the soil becomes A-3a.
                        If P10 + P40 + P200 >= 0.5 Then
                            oneSoil.Classification.AASHTO_Texture = "Sand"
                            oneSoil.Classification.AASHTO_SoilGroup = "A-3a"
                            oneSoil.Classification.AASHTO_Classified = True
                        End If
                    End If
                    ' The four A-2 blocks form a two-by-two split: PI at or below 0.1 versus
                    ' above, and LL at or below 0.4 versus above. Any coarse soil with P200 at
                    ' most 0.35 that reaches them gets exactly one A-2 subgroup.
                    If Not oneSoil.Classification.AASHTO_Classified AndAlso P200 <= 0.35 AndAlso oneSoil.Classification.Plasticity_Index <= 0.1 Then
                        If oneSoil.Classification.Liquid_Limit <= 0.4 Then
                            oneSoil.Classification.AASHTO_Texture = "Silty or clayey gravel and sand"
                            oneSoil.Classification.AASHTO_SoilGroup = "A-2-4"
                            oneSoil.Classification.AASHTO_Classified = True
                        End If
                    End If
                    If Not oneSoil.Classification.AASHTO_Classified AndAlso P200 <= 0.35 AndAlso oneSoil.Classification.Plasticity_Index <= 0.1 Then
                        If oneSoil.Classification.Liquid_Limit > 0.4 Then
                            oneSoil.Classification.AASHTO_Texture = "Silty or clayey gravel and sand"
                            oneSoil.Classification.AASHTO_SoilGroup = "A-2-5"
                            oneSoil.Classification.AASHTO_Classified = True
                        End If
                    End If
                    If Not oneSoil.Classification.AASHTO_Classified AndAlso P200 <= 0.35 AndAlso oneSoil.Classification.Plasticity_Index > 0.1 Then
                        If oneSoil.Classification.Liquid_Limit <= 0.4 Then
                            oneSoil.Classification.AASHTO_Texture = "Silty or clayey gravel and sand"
                            oneSoil.Classification.AASHTO_SoilGroup = "A-2-6"
                            oneSoil.Classification.AASHTO_Classified = True
                        End If
                    End If
                    If Not oneSoil.Classification.AASHTO_Classified AndAlso P200 <= 0.35 AndAlso oneSoil.Classification.Plasticity_Index > 0.1 Then
                        If oneSoil.Classification.Liquid_Limit > 0.4 Then
                            oneSoil.Classification.AASHTO_Texture = "Silty or clayey gravel and sand"
                            oneSoil.Classification.AASHTO_SoilGroup = "A-2-7"
                            oneSoil.Classification.AASHTO_Classified = True
                        End If
                    End If

                End If

                ' The group index is computed even when the group is "N/A", because that case goes
                ' through the Else formula.
                Dim AASHTO_GroupIndex As Double
                ' Calculate group index
                If oneSoil.Classification.AASHTO_SoilGroup = "A-2-6" OrElse oneSoil.Classification.AASHTO_SoilGroup = "A-2-7" Then
                    ' For A-2-6 and A-2-7, only the fines-and-plasticity term is used. For
                    ' example, P200 0.30 and PI 0.15 give a = 0.15 and d = 5, so the index is
                    ' 0.75.
                    Dim a = 0.01 * ((P200 * 100.0) - 15.0)
                    Dim d = oneSoil.Classification.Plasticity_Index * 100.0 - 10.0
                    AASHTO_GroupIndex = a * d
                    ' A negative product is stored as 0, so the index is never below zero.
                    oneSoil.Classification.AASHTO_GroupIndex = IIf(AASHTO_GroupIndex > 0.0, AASHTO_GroupIndex, 0)
                Else
                    ' Limits are scaled to percent first. With P200 0.50, LL 0.45 and PI 0.15: a =
                    ' 15, b = 5, c = 15*(0.2+0.025) = 3.375, d*e = 0.35*5 = 1.75, giving about
                    ' 5.1.
                    Dim a = P200 * 100.0 - 35.0
                    ' The LL term is in percent above 40. It makes the first term grow faster as
                    ' LL rises above 40 and slower below it.
                    Dim b = oneSoil.Classification.Liquid_Limit * 100.0 - 40.0
                    Dim c As Double = a * (0.2 + 0.005 * b)
                    ' This is the same fines-and-plasticity product used for A-2-6 and A-2-7,
                    ' added here to the P200 and LL term.
                    Dim d = 0.01 * ((P200 * 100.0) - 15.0)
                    Dim e = oneSoil.Classification.Plasticity_Index * 100.0 - 10.0
                    AASHTO_GroupIndex = c + d * e
                    ' As in the A-2 case, a negative result is stored as 0.
                    oneSoil.Classification.AASHTO_GroupIndex = IIf(AASHTO_GroupIndex > 0.0, AASHTO_GroupIndex, 0)
                End If

            End Sub

        End Class

        Partial Public Class SWCCMethods

            ''' <summary>
            ''' These are private to SWCCMethods, so only members of that nested class can read
            ''' them, across all of its partial declarations.
            ''' </summary>
            Private Const FRED_A As Integer = 12
            Private Const FRED_N As Integer = 1
            Private Const FRED_M As Integer = 1
            Private Const FRED_B As Integer = 3000

        End Class


    End Class
End Namespace
