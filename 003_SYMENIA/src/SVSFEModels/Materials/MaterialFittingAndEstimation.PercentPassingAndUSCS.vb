' Splits a measured grain-size curve into clay, silt, sand and coarse fractions for the USDA, USCS
' or AASHTO boundaries, finds percentile diameters and an averaged effective grain diameter,
' clears a GrainsizeDistribution's statistics, percentages and fit parameters, and runs the USCS
' classification of a soil. The curve arrives as parallel lists of diameters and cumulative
' passing values, which are expected in ascending diameter order. Every interpolation walks
' adjacent point pairs and keeps only the last pair that meets its test. USCS_Classify reads
' percentages and D10/D30/D60 already stored on the soil, so those must be filled before it is
' called.
Imports System.Math
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAConstants
Imports SYMENIA.SVSFEModels.Material_Fitting_and_Estimation
Imports SYMENIA.SYMENIAUtilities.Validator
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModelsDEF
Imports System.Collections.Generic
Imports SYMENIA.SYMENIASettings
Imports SYMENIA.SVSFEModels.Serialized.DataEntryForms
Imports SYMENIA.SVSFEModels.SettingsDB

Namespace SVSFEModels.Materials
Partial Public Class MaterialFittingAndEstimation

    Partial Public Class GrainsizeDistributionMethods

        ''' <summary>
        ''' Invokes calculation of decimal percent materials passing. 
        ''' </summary>
        ''' <param name="nPoints">Number of grainsize points</param>
        ''' <param name="xValues">List of particle diameters</param>
        ''' <param name="yValues">List of cumulative percents passing for each diameter in xValues</param>
        ''' <param name="Percenttobecalculated"> A String containing the classification system name ("USDA" or "USCS" or "AASHTO")</param>
        ''' <param name="result"> List containing resulting percent materials passing </param>
        ''' <returns>Boolean value indicating success or failure</returns>
        ''' <remarks></remarks>
        Private Shared Function Calc_PercentPassing(ByVal nPoints As Integer,
                                       ByVal xValues As List(Of Double),
                                       ByVal yValues As List(Of Double),
                                       ByVal Percenttobecalculated As String,
                                       ByRef result As List(Of Double)) As Boolean

            'Constants
            '
            Const fpUSDASandBreakMin As Single = 0.002
            ' Class boundaries as diameters: each loop below reads the passing value at one
            ' boundary, and the Min/Max pairs set which starting points a loop accepts.
            Const fpUSDASandBreakMax As Single = 0.05
            Const fpUSCSSiltBreakMin As Single = 0.005
            Const fpUSCSSiltSandBreak As Single = 0.075
            Const fpUSCSGravelBreak As Single = 4.75
            Const fpAASHTOSiltBreakMin As Single = 0.002
            Const fpAASHTOGravelBreak As Single = 2.0


            'Profile percentile sizings
            Dim D5 As Double
            Dim D10 As Double
            Dim D25 As Double
            Dim D30 As Double
            Dim D50 As Double
            Dim D75 As Double
            Dim D95 As Double
            Dim D60 As Double
            Dim D16 As Double
            Dim D20 As Double
            Dim D84 As Double
            'Size increments (Ones for class boundaries)
            Dim m As Double
            Dim b As Double
            Dim i As Integer
            Dim xLower As Double
            Dim yLower As Double
            Dim xUpper As Double
            Dim yUpper As Double
            ' These three boundaries are variables, not constants, but each one only serves as the
            ' upper limit of the first loop in its branch.
            Dim fpUSDASiltBreak As Single = 0.002
            Dim fpUSCSSandSiltBreak As Single = 0.005
            Dim fpAASHTOClaySiltBreak As Single = 0.002

            Dim Error_Msg As String


            ' D5, D75, D95 and D30 are reused here as passing values at the four class boundaries,
            ' not as percentile diameters; the other D names are never assigned, and any boundary
            ' no segment reaches stays 0.
            D5 = 0
            D10 = 0
            D25 = 0
            D30 = 0
            D50 = 0
            D75 = 0
            D95 = 0
            D60 = 0
            D16 = 0
            D20 = 0
            D84 = 0

            ' The match is exact and case sensitive, so "uscs" falls to Case Else.
            Select Case Percenttobecalculated

                Case "USDA"

                    ' Finds the passing value at 0.002 by log-linear interpolation. Each
                    ' qualifying point is paired with its successor, and later pairs overwrite
                    ' earlier ones. With ascending diameters the last pair whose start is below
                    ' the break usually straddles it, so that pair gives the result.
                    For i = 0 To nPoints - 1
                        If xValues(i) > 0 And xValues(i) < fpUSDASiltBreak Then
                            xLower = xValues(i)
                            yLower = yValues(i)

                            ' The last point has no successor. Setting xUpper to 0 makes the
                            ' xLower < xUpper test fail, so that point is skipped.
                            If i = nPoints - 1 Then
                                xUpper = 0
                                yUpper = 0
                            Else
                                xUpper = xValues(i + 1)
                                yUpper = yValues(i + 1)
                            End If

                            ' A strictly larger xUpper keeps the Log10 denominator non-zero and
                            ' both logarithms defined. Pairs that are out of order or repeat a
                            ' diameter are ignored.
                            If xLower < xUpper Then
                                m = (yUpper - yLower) / (Log10(xUpper) - Log10(xLower))
                                b = yUpper - m * Log10(xUpper)
                                ' Worked example: (0.001, 0.10) and (0.01, 0.30) give m = 0.2/(−2
                                ' − (−3)) = 0.2 and b = 0.30 − 0.2·(−2) = 0.70. At Log10(0.002) =
                                ' −2.699 this gives D5 ≈ 0.160.
                                D5 = m * Log10(0.002) + b

                                ' Extrapolating a steep segment past the data can give a negative
                                ' value, so it is floored at zero.
                                If D5 < 0 Then D5 = 0
                            End If
                        End If
                    Next

                    ' Same scheme for the passing value at 0.05, using points from 0.002 to 0.05
                    ' inclusive.
                    For i = 0 To nPoints - 1
                        If xValues(i) >= fpUSDASandBreakMin And xValues(i) <= fpUSDASandBreakMax Then
                            xLower = xValues(i)
                            yLower = yValues(i)

                            If i = nPoints - 1 Then
                                xUpper = 0
                                yUpper = 0
                            Else
                                xUpper = xValues(i + 1)
                                yUpper = yValues(i + 1)
                            End If

                            If xLower < xUpper Then
                                m = (yUpper - yLower) / (Log10(xUpper) - Log10(xLower))
                                b = yUpper - m * Log10(xUpper)
                                D75 = m * Log10(0.05) + b
                                If D75 < 0 Then D75 = 0
                            End If
                        End If
                    Next
                    ' Passing value at 2, using points from 0.05 to 2. A point sitting exactly on
                    ' 0.05 qualifies for both this loop and the previous one.
                    For i = 0 To nPoints - 1
                        If xValues(i) >= fpUSDASandBreakMax And xValues(i) <= 2 Then

                            xLower = xValues(i)
                            yLower = yValues(i)

                            If i = nPoints - 1 Then
                                xUpper = 0
                                yUpper = 0
                            Else
                                xUpper = xValues(i + 1)
                                yUpper = yValues(i + 1)
                            End If

                            If xLower < xUpper Then
                                m = (yUpper - yLower) / (Log10(xUpper) - Log10(xLower))
                                b = yUpper - m * Log10(xUpper)
                                D95 = m * Log10(2) + b
                                If D95 < 0 Then D95 = 0
                            End If
                        End If
                    Next
                    ' Passing value at 300, using points above 2. When the data end below 300,
                    ' this extrapolates the last segment that has a successor.
                    For i = 0 To nPoints - 1
                        If xValues(i) > 2 Then
                            xLower = xValues(i)
                            yLower = yValues(i)

                            If i = nPoints - 1 Then
                                xUpper = 0
                                yUpper = 0
                            Else
                                xUpper = xValues(i + 1)
                                yUpper = yValues(i + 1)
                            End If

                            If xLower < xUpper Then
                                m = (yUpper - yLower) / (Log10(xUpper) - Log10(xLower))
                                b = yUpper - m * Log10(xUpper)
                                D30 = m * Log10(300) + b
                                If D30 < 0 Then D30 = 0
                            End If
                        End If
                    Next
                    ' Only the 300 value is capped at 1.0, which treats the passing values as
                    ' fractions of one rather than percentages.
                    If D30 > 1.0 Then D30 = 1.0

                    ' Case USCS
                Case "USCS"

                    ' USCS uses 0.005 for the lowest boundary, so the first loop admits points
                    ' below 0.005 and reads the passing value there.
                    For i = 0 To nPoints - 1
                        If ((xValues(i) > 0) And (xValues(i) < fpUSCSSandSiltBreak)) Then
                            xLower = xValues(i)
                            yLower = yValues(i)

                            If i = nPoints - 1 Then
                                xUpper = 0
                                yUpper = 0
                            Else
                                xUpper = xValues(i + 1)
                                yUpper = yValues(i + 1)
                            End If

                            If xLower < xUpper Then
                                m = (yUpper - yLower) / (Log10(xUpper) - Log10(xLower))
                                b = yUpper - m * Log10(xUpper)
                                D5 = m * Log10(0.005) + b
                                If D5 < 0 Then D5 = 0
                            End If
                        End If
                    Next

                    ' Passing value at 0.075, using points from 0.005 to 0.075.
                    For i = 0 To nPoints - 1
                        If ((xValues(i) >= fpUSCSSiltBreakMin) And (xValues(i) <= fpUSCSSiltSandBreak)) Then
                            xLower = xValues(i)
                            yLower = yValues(i)

                            If i = nPoints - 1 Then
                                xUpper = 0
                                yUpper = 0
                            Else
                                xUpper = xValues(i + 1)
                                yUpper = yValues(i + 1)
                            End If

                            If xLower < xUpper Then
                                m = (yUpper - yLower) / (Log10(xUpper) - Log10(xLower))
                                b = yUpper - m * Log10(xUpper)
                                D75 = m * Log10(0.075) + b
                                If D75 < 0 Then D75 = 0
                            End If
                        End If
                    Next

                    ' Passing value at the 4.75 gravel break, using points from 0.075 to 4.75.
                    For i = 0 To nPoints - 1
                        If ((xValues(i) >= fpUSCSSiltSandBreak) And (xValues(i) <= fpUSCSGravelBreak)) Then
                            xLower = xValues(i)
                            yLower = yValues(i)

                            If i = nPoints - 1 Then
                                xUpper = 0
                                yUpper = 0
                            Else
                                xUpper = xValues(i + 1)
                                yUpper = yValues(i + 1)
                            End If

                            ' The xLower < xUpper test already rules out equal diameters, so the
                            ' outer test adds no further case.
                            If xLower <> xUpper Then
                                If xLower < xUpper Then
                                    m = (yUpper - yLower) / (Log10(xUpper) - Log10(xLower))
                                    b = yUpper - m * Log10(xUpper)
                                    D95 = m * Log10(fpUSCSGravelBreak) + b
                                    If D95 < 0 Then D95 = 0
                                End If
                            End If
                        End If
                    Next

                    ' Passing value at 300 from points above 4.75, capped at 1.0 after the loop as
                    ' in the USDA branch.
                    For i = 0 To nPoints - 1
                        If xValues(i) > fpUSCSGravelBreak Then
                            xLower = xValues(i)
                            yLower = yValues(i)

                            If i = nPoints - 1 Then
                                xUpper = 0
                                yUpper = 0
                            Else
                                xUpper = xValues(i + 1)
                                yUpper = yValues(i + 1)
                            End If

                            If xLower < xUpper Then
                                m = (yUpper - yLower) / (Log10(xUpper) - Log10(xLower))
                                b = yUpper - m * Log10(xUpper)
                                D30 = m * Log10(300) + b
                                If D30 < 0 Then D30 = 0
                            End If
                        End If
                    Next
                    If D30 > 1.0 Then D30 = 1.0
                    Exit Select

                    ' AASHTO 
                Case "AASHTO"

                    ' AASHTO reads its lowest boundary at 0.002, like USDA.
                    For i = 0 To nPoints - 1
                        If ((xValues(i) > 0) And (xValues(i) < fpAASHTOClaySiltBreak)) Then
                            xLower = xValues(i)
                            yLower = yValues(i)

                            If i = nPoints - 1 Then
                                xUpper = 0
                                yUpper = 0
                            Else
                                xUpper = xValues(i + 1)
                                yUpper = yValues(i + 1)
                            End If

                            If xLower < xUpper Then
                                m = (yUpper - yLower) / (Log10(xUpper) - Log10(xLower))
                                b = yUpper - m * Log10(xUpper)
                                D5 = (m * Log10(fpAASHTOClaySiltBreak)) + b
                                If D5 < 0 Then D5 = 0
                            End If
                        End If
                    Next

                    For i = 0 To nPoints - 1
                        ' The upper limit reuses the USCS 0.075 constant, so AASHTO and USCS share
                        ' the 0.075 boundary.
                        If ((xValues(i) >= fpAASHTOSiltBreakMin) And (xValues(i) <= fpUSCSSiltSandBreak)) Then
                            xLower = xValues(i)
                            yLower = yValues(i)

                            If i = nPoints - 1 Then
                                xUpper = 0
                                yUpper = 0
                            Else
                                xUpper = xValues(i + 1)
                                yUpper = yValues(i + 1)
                            End If

                            If xLower < xUpper Then
                                m = (yUpper - yLower) / (Log10(xUpper) - Log10(xLower))
                                b = yUpper - m * Log10(xUpper)
                                D75 = (m * Log10(0.075)) + b
                                If D75 < 0 Then D75 = 0
                            End If
                        End If
                    Next

                    For i = 0 To nPoints - 1
                        ' Passing value at the 2.0 AASHTO gravel break, using points from 0.075 to
                        ' 2.0.
                        If ((xValues(i) >= fpUSCSSiltSandBreak) And (xValues(i) <= fpAASHTOGravelBreak)) Then
                            xLower = xValues(i)
                            yLower = yValues(i)

                            If i = nPoints - 1 Then
                                xUpper = 0
                                yUpper = 0
                            Else
                                xUpper = xValues(i + 1)
                                yUpper = yValues(i + 1)
                            End If
                            If xLower <> xUpper Then
                                If xLower < xUpper Then
                                    m = (yUpper - yLower) / (Log10(xUpper) - Log10(xLower))
                                    b = yUpper - m * Log10(xUpper)
                                    D95 = (m * Log10(fpAASHTOGravelBreak)) + b
                                    If D95 < 0 Then D95 = 0
                                End If
                            End If
                        End If
                    Next
                    ' Passing value at 300 from points above 2.0, capped at 1 after the loop.
                    For i = 0 To nPoints - 1
                        If xValues(i) > fpAASHTOGravelBreak Then
                            xLower = xValues(i)
                            yLower = yValues(i)

                            If i = nPoints - 1 Then
                                xUpper = 0
                                yUpper = 0
                            Else
                                xUpper = xValues(i + 1)
                                yUpper = yValues(i + 1)
                            End If

                            If xLower < xUpper Then
                                m = (yUpper - yLower) / (Log10(xUpper) - Log10(xLower))
                                b = yUpper - m * Log10(xUpper)
                                D30 = (m * Log10(300)) + b
                                If D30 < 0 Then D30 = 0
                            End If
                        End If
                    Next

                    If D30 > 1 Then D30 = 1
                ' An unknown system only sets a local message that is never returned. All boundary
                ' values stay 0, so four zeros are appended.
                Case Else
                    Error_Msg = "12P30 CALC_PERCENT_PASSING ROUTINE SVInitializeData Error"

            End Select
            ' Four values are appended in the order lowest class, second, third, coarse. Each is
            ' the difference between adjacent boundary values, rounded through Single. The list
            ' must already exist, and it is not cleared first.
            result.Add(CSng(D5))
            result.Add(CSng(D75 - D5))
            result.Add(CSng(D95 - D75))
            ' Worked example: D5 = 0.16, D75 = 0.40, D95 = 0.85 and D30 = 1.0 give 0.16, 0.24,
            ' 0.45 and 0.15. If the 300 value were below the D95 value, coarse would be 0 instead
            ' of negative.
            If D30 < D95 Then
                result.Add(0)
            Else
                result.Add(CSng(D30 - D95))
            End If

            ' Returns True on every path, including an unrecognised system name.
            Return True

        End Function

        ''' <summary>
        ''' Calculates percentile grain diameter.
        ''' </summary>
        ''' <param name="nPoints">Number of grainsize distribution (gsd) points</param>
        ''' <param name="xValues">Array of particle diameters/x values</param>
        ''' <param name="yValues">Array of percents corresponding to particle diameters in xValues</param>
        ''' <param name="Percent_Passing">Percent passing for which to calculate percentile diameter</param>
        ''' <returns>Percentile grain diameter</returns>
        ''' <remarks></remarks>
        Private Shared Function Calc_GrainDiameter(ByVal nPoints As Integer,
                                      ByVal xValues As List(Of Double),
                                       ByVal yValues As List(Of Double),
                                       ByVal Percent_Passing As Double) As Double

            Dim xLower As Double
            Dim yLower As Double
            Dim xUpper As Double
            Dim yUpper As Double
            Dim m As Double
            Dim b As Double
            Dim i As Integer
            Dim Grain_Diameter As Double


            ' The result is 0 whenever no point or segment sets Grain_Diameter, for example when
            ' the first passing value already exceeds the target.
            Calc_GrainDiameter = 0


            ' Interpolation here is linear in diameter, unlike the log scale in
            ' Calc_PercentPassing. Passing values must ascend and use the same scale as
            ' Percent_Passing.
            For i = 0 To nPoints - 1

                ' Once a point passes more than the target, the walk stops. The value kept is then
                ' from the last point at or below the target.
                If yValues(i) > Percent_Passing Then Exit For
                ' An exact hit takes that point's diameter directly. A later point still at or
                ' below the target can overwrite it.
                If yValues(i) = Percent_Passing Then
                    'Percentile point the same as last data point
                    Grain_Diameter = xValues(i)
                Else
                    If yValues(i) < Percent_Passing Then

                        xLower = xValues(i)
                        yLower = yValues(i)
                        ' The final point has no successor, so its zeroed upper bound fails the
                        ' next test. When every point is below the target, the result is therefore
                        ' the previous segment extended past the data.
                        If i = nPoints - 1 Then
                            xUpper = 0
                            yUpper = 0
                        Else
                            xUpper = xValues(i + 1)
                            yUpper = yValues(i + 1)
                        End If
                        ' Equal passing values would make the slope zero and the division below
                        ' undefined, so flat segments are skipped.
                        If xLower < xUpper Then
                            If yUpper <> yLower Then
                                m = (yUpper - yLower) / (xUpper - xLower)
                                b = yUpper - m * xUpper
                                ' Worked example: (0.1, 8) and (0.2, 12) with a target of 10 give
                                ' m = 4/0.1 = 40 and b = 12 − 40·0.2 = 4. The diameter is (10 −
                                ' 4)/40 = 0.15.
                                Grain_Diameter = (Percent_Passing - b) / m
                            End If
                        End If
                    End If
                End If
            Next

            Calc_GrainDiameter = Grain_Diameter

        End Function


        ''' <summary>
        ''' Calculates Effective Grain Size only.
        '''
        '''     Effective Grain Size :  usually defined as D10  
        '''    (diameter corresponding to 10% passing), the grain
        '''    diameter through which the smallest 10% of soil by
        '''    weight will pass.  This is a common metric used to
        '''    characterize porosity and permeability in geotechnical
        '''    engineering. Some conventions use D20.
        '''    
        ''' D10 = effective grain size for sediment mixture
        ''' 
        ''' </summary>
        ''' <param name="xValues">List containing particle diameters/x values</param>
        ''' <param name="yValues">List containing cumulative percents corresponding to particle diameters in xValues</param>
        ''' <param name="nType">Averaging method (1=Harmonic, 2=Arithmetic, 3=Geometric)</param>
        ''' <returns> Double value representing the effective grain diameter</returns>
        ''' <remarks></remarks>
        Private Shared Function Calc_EffGrainDia(ByVal xValues As List(Of Double), ByVal yValues As List(Of Double), ByVal nType As Integer) As Double

            ' Summing variable
            Dim sum0 As Double
            Dim ndat As Integer
            Dim i As Integer
            Dim dx As Double
            Dim slope As Double
            Dim Result As Double = 0

            sum0 = 0
            ' With either list empty the result is 0. Otherwise the point count comes from xValues
            ' alone, so yValues must be at least as long.
            If xValues.Count > 0 AndAlso yValues.Count > 0 Then
                ndat = xValues.Count
                ' Each method sums each interval's fraction divided by a representative diameter
                ' for the interval, then returns the reciprocal. Any nType other than 1, 2 or 3
                ' returns 0.
                Select Case nType
                    Case 1
                        '
                        ' Apply harmonic-mean formula.
                        For i = 1 To ndat - 1
                            If xValues(i - 1) > 0.0 Then
                                ' dx is the harmonic mean of the two end diameters; only the left
                                ' end is checked for being positive.
                                dx = 1.0 / (0.5 * (1.0 / xValues(i) + 1.0 / xValues(i - 1)))
                                sum0 = sum0 + (yValues(i) - yValues(i - 1)) / dx
                            End If
                        Next i
                        ' Adds 1.5 times the first fraction divided by the first diameter, the
                        ' same term as in case 3.
                        sum0 = sum0 + 1.5 * yValues(0) / xValues(0)
                        ' Unlike cases 2 and 3, the reciprocal is taken without first checking
                        ' that sum0 is positive.
                        Result = 1.0 / sum0
                    Case 2
                        '
                        ' Apply arithmetic-mean formula.
                        For i = 1 To ndat - 1
                            If (xValues(i) + xValues(i - 1)) > 0 Then
                                ' Here the divisor is the arithmetic mean. Worked example: (0.1,
                                ' 0.2) and (0.3, 1.0) give 0.8·2/0.4 = 4, so the result is 0.25.
                                ' This case adds no term for the first point.
                                sum0 = sum0 + (yValues(i) - yValues(i - 1)) * 2 / (xValues(i) + xValues(i - 1))
                            End If
                        Next i
                        ' When no interval adds a positive amount, the result stays 0 instead of
                        ' being a division by zero.
                        If sum0 > 0.0 Then Result = 1.0 / sum0
                    Case 3
                        '
                        ' Apply geometric-mean formula.
                        For i = 1 To ndat - 1
                            slope = 0.0
                            If xValues(i - 1) > 0.0 Then
                                ' slope·ln(x_i/x_{i−1}) equals the fraction divided by the
                                ' logarithmic mean of the two diameters. A zero-width interval
                                ' keeps slope 0 and adds nothing.
                                If xValues(i) - xValues(i - 1) <> 0.0 Then slope = (yValues(i) - yValues(i - 1)) / (xValues(i) - xValues(i - 1))
                                sum0 = sum0 + slope * Log(xValues(i) / xValues(i - 1))
                            End If
                        Next i
                        ' The material below the first measured diameter is counted as 1.5 times
                        ' its fraction over that diameter, the same term as in case 1.
                        sum0 = sum0 + 1.5 * yValues(0) / xValues(0)
                        If sum0 > 0.0 Then Result = 1.0 / sum0
                End Select
            End If

            Return Result
        End Function

        ''' <summary>
        ''' Zeroes every percentile diameter and descriptive statistic on the distribution. Unlike
        ''' the two reset methods below, it does not check for Nothing, so callers must pass an
        ''' instance.
        ''' </summary>
        Private Shared Sub ResetStats(ByVal aGrainsize As GrainsizeDistribution)

            'Cumulative Grainsize statistics
            aGrainsize.D5 = 0
            aGrainsize.D10 = 0
            aGrainsize.D16 = 0
            aGrainsize.D20 = 0
            aGrainsize.D25 = 0
            aGrainsize.D30 = 0
            aGrainsize.D50 = 0
            aGrainsize.D60 = 0
            aGrainsize.D75 = 0
            aGrainsize.D84 = 0
            aGrainsize.D95 = 0


            aGrainsize.Modes = 0
            aGrainsize.Median = 0
            aGrainsize.Graphic_Mean = 0
            aGrainsize.Phi_Quartile_Skewness = 0
            aGrainsize.Graphic_Skewness = 0
            aGrainsize.Inclusive_Graphic_Skewness = 0
            aGrainsize.Kurtosis = 0
            aGrainsize.Graphic_Standard_Deviation = 0
            aGrainsize.Inclusive_Graphic_Standard_Deviation = 0
            aGrainsize.Cc = 0
            aGrainsize.Cu = 0
            aGrainsize.Effective_Grain_Diameter = 0
            aGrainsize.Sorting_Index = 0


        End Sub

        ''' <summary>
        ''' Zeroes the four class fractions and their total for each of USDA, USCS and AASHTO; a
        ''' Nothing argument is ignored.
        ''' </summary>
        Private Shared Sub ResetPercentages(ByVal aGrainsize As GrainsizeDistribution)
            If aGrainsize IsNot Nothing Then
                aGrainsize.USDA_Percent_Clay = 0
                aGrainsize.USDA_Percent_Silt = 0
                aGrainsize.USDA_Percent_Sand = 0
                aGrainsize.USDA_Percent_Coarse = 0
                aGrainsize.USDAPercentTotal = 0

                aGrainsize.USCS_Percent_Clay = 0
                aGrainsize.USCS_Percent_Silt = 0
                aGrainsize.USCS_Percent_Sand = 0
                aGrainsize.USCS_Percent_Coarse = 0
                aGrainsize.USCSPercentTotal = 0

                aGrainsize.AASHTO_Percent_Clay = 0
                aGrainsize.AASHTO_Percent_Silt = 0
                aGrainsize.AASHTO_Percent_Sand = 0
                aGrainsize.AASHTO_Percent_Coarse = 0
                aGrainsize.AASHTOPercentTotal = 0
            End If

        End Sub

        ''' <summary>
        ''' Clears the unimodal and bimodal fit coefficients, error values and fit flags. It also
        ''' sets the two hr parameters and the smallest particle size back to their starting values
        ''' for the given unit type.
        ''' </summary>
        Private Shared Sub ResetFits(ByVal aGrainsize As GrainsizeDistribution, ByVal unitType As UNIT_TYPE)
            If aGrainsize IsNot Nothing Then
                ' Grainsize unimodal fit parameters
                aGrainsize.agr = 0
                aGrainsize.ngr = 0
                aGrainsize.mgr = 0

                ' The metric value 0.001 is multiplied by 0.03937 for any non-metric unit type,
                ' giving 0.00003937. IIf evaluates both branches and returns Object, so CSng
                ' converts the chosen value.
                aGrainsize.hrgr = CSng(IIf(unitType = UNIT_TYPE.METRIC, 0.001, 0.001 * 0.03937))
                aGrainsize.Smallest_Particle_Size = CSng(IIf(unitType = UNIT_TYPE.METRIC, 0.00001, 0.00001 * 0.03937))
                aGrainsize.Unimodal_Fit = False
                aGrainsize.Unimodal_Error = 0

                ' Grainsize bimodal fit parameters
                aGrainsize.abi = 0
                aGrainsize.nbi = 0
                aGrainsize.mbi = 0
                aGrainsize.jbi = 0
                aGrainsize.kbi = 0
                aGrainsize.lbi = 0
                aGrainsize.Bimodal_Split = 0

                aGrainsize.hrbi = CSng(IIf(unitType = UNIT_TYPE.METRIC, 0.001, 0.001 * 0.03937))
                ' Smallest_Particle_Size receives the same value it was given in the unimodal
                ' block, 0.00001 or 0.00001·0.03937.
                aGrainsize.Smallest_Particle_Size = CSng(IIf(unitType = UNIT_TYPE.METRIC, 0.00001, 0.00001 * 0.03937))
                aGrainsize.Bimodal_Fit = False
                aGrainsize.Bimodal_Error = 0
            End If

        End Sub

    End Class

    Partial Public Class ClassificationMethods

        ''' <summary>
        ''' Classifies a soil under USCS from its stored percentages, D10/D30/D60 and Atterberg
        ''' limits. The texture is set only when every required input passes IsValidDouble, and
        ''' otherwise left empty.
        ''' </summary>
        Public Shared Sub USCS_Classify(ByVal oneSoil As OneSoil)

            ' 
            '------------------------------------------------------------------------------------
            '
            ' Classify material according to USCS.
            '
            '------------------------------------------------------------------------------------
            '
            '

            Dim Percent_Less_Than_075mm As Double
            Dim Percent_Less_Than_300mm As Double

            Dim Fines_Description As String


            ' A missing soil or classification leaves everything untouched. Past that check, the
            ' texture and flag are cleared first, so any later failed test leaves the soil marked
            ' unclassified.
            If oneSoil IsNot Nothing Then

                If oneSoil.Classification IsNot Nothing Then

                    oneSoil.Classification.USCS_Texture = ""
                    oneSoil.Classification.USCS_Classified = False

                    Fines_Description = ""

                    If oneSoil.GrainsizeDistribution IsNot Nothing Then
                        ' Sand, silt and clay must all be valid. The coarse fraction is not read.
                        If IsValidDouble(oneSoil.GrainsizeDistribution.USCS_Percent_Silt) AndAlso
                     IsValidDouble(oneSoil.GrainsizeDistribution.USCS_Percent_Sand) AndAlso
                     IsValidDouble(oneSoil.GrainsizeDistribution.USCS_Percent_Clay) Then

                            ' Silt plus clay is the finer-than-0.075 fraction. For example, silt
                            ' 0.20 and clay 0.10 give 0.30.
                            Percent_Less_Than_075mm = oneSoil.GrainsizeDistribution.USCS_Percent_Silt + oneSoil.GrainsizeDistribution.USCS_Percent_Clay
                            ' Clay, sand and silt together make the finer-than-300 fraction.
                            ' Adding sand 0.50 to the example above gives 0.80.
                            Percent_Less_Than_300mm = oneSoil.GrainsizeDistribution.USCS_Percent_Clay + oneSoil.GrainsizeDistribution.USCS_Percent_Sand + oneSoil.GrainsizeDistribution.USCS_Percent_Silt
                            ' Is it worthwhile to continue?

                            If IsValidDouble(oneSoil.GrainsizeDistribution.D10) AndAlso
                         IsValidDouble(oneSoil.GrainsizeDistribution.D30) AndAlso
                         IsValidDouble(oneSoil.GrainsizeDistribution.D60) Then

                                ' Data file is potentially class 1 or 2.  Test the fines area.

                                If IsValidDouble(oneSoil.Classification.Plastic_Limit.Value) Then
                                    If IsValidDouble(oneSoil.Classification.Liquid_Limit.Value) Then

                                        ' Reached only when D10, D30, D60, the plastic limit and
                                        ' the liquid limit all pass IsValidDouble.
                                        ' Fines_Description enters as an empty string, and the
                                        ' Classification object is passed along with the values.
                                        oneSoil.Classification.USCS_Texture = ClassificationMethods.Classify_USCS_ASTM(
                                        Percent_Less_Than_075mm,
                                        Percent_Less_Than_300mm,
                                        oneSoil.GrainsizeDistribution.D10,
                                        oneSoil.GrainsizeDistribution.D30,
                                        oneSoil.GrainsizeDistribution.D60,
                                        oneSoil.Classification.Plastic_Limit.Value,
                                        oneSoil.Classification.Liquid_Limit.Value,
                                        Fines_Description,
                                        oneSoil.Classification)
                                        ' The classified flag simply mirrors whether the returned
                                        ' texture is non-empty.
                                        oneSoil.Classification.USCS_Classified = (oneSoil.Classification.USCS_Texture <> "")

                                    End If
                                End If
                            End If
                        End If
                    End If



                End If
            End If

        End Sub
    End Class

End Class
End Namespace
