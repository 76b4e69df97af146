Imports System.IO
Imports Xunit
Imports SYMENIA.SVSFEModels

Public Class ThawFrontTests

    <Fact>
    Public Sub ThawFrontCurveFollowsTheZeroCrossingOfTheStepFiles()
        Dim basePath As String = Path.Combine(Path.GetTempPath(), "thaw-" & Guid.NewGuid().ToString("N"))
        ' step n: warm above depth 7.5 - 2(n - 1), frozen below (depth column 3 of a 1D result)
        For n As Integer = 1 To 3
            Dim front As Double = 7.5 - 2 * (n - 1)
            Dim lines As New List(Of String) From {"Time: " & n, "{", "}"}
            For d As Integer = 0 To 10
                lines.Add((d + 1) & " " & (d - front).ToString(Globalization.CultureInfo.InvariantCulture) & " 0 " & d)
            Next
            File.WriteAllLines(basePath & "_" & n & ".txt", lines)
        Next

        Dim tf As New ThawFronts() With {.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V, .StartTime = 1, .FinalTime = 3, .ThawTemp = 0.0}
        tf.TopCoord = 10
        tf.BottomCoord = 0
        tf.PathToDataFile = basePath
        tf.DetThawFront()

        ' one curve through the crossings in time order (the ends may be repeated where the curve is
        ' extended to the time bounds)
        Assert.Single(tf.ThawContour)
        Dim curve = tf.ThawContour(0).xTime.Zip(tf.ThawContour(0).yThawDepth, Function(t, d) (t, Math.Round(d, 3))).Distinct().ToList()
        Assert.Equal({(1.0, 7.5), (2.0, 5.5), (3.0, 3.5)}, curve)
    End Sub

    <Fact>
    Public Sub TwoFrontsPerStepGiveTwoCurvesThroughTheirOwnCrossings()
        Dim basePath As String = Path.Combine(Path.GetTempPath(), "thaw-" & Guid.NewGuid().ToString("N"))
        ' step n: frozen between a lower front 3 - (n - 1) / 2 and an upper front 7.5 - (n - 1) / 2, thawed above and below
        For n As Integer = 1 To 3
            Dim lower As Double = 3 - (n - 1) / 2, upper As Double = 7.5 - (n - 1) / 2
            Dim lines As New List(Of String) From {"Time: " & n, "{", "}"}
            For d As Integer = 0 To 10
                lines.Add((d + 1) & " " & Math.Max(lower - d, d - upper).ToString(Globalization.CultureInfo.InvariantCulture) & " 0 " & d)
            Next
            File.WriteAllLines(basePath & "_" & n & ".txt", lines)
        Next

        ' steps an hour or a day apart; either way a crossing's nearest neighbour is the next step's on the same front
        For Each unit As String In {"hr", "day"}
            Dim tf As New ThawFronts() With {.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V, .StartTime = 1, .FinalTime = 3, .ThawTemp = 0.0, .timeUnit = unit}
            tf.TopCoord = 10
            tf.BottomCoord = 0
            tf.PathToDataFile = basePath
            tf.DetThawFront()

            Dim curves = tf.ThawContour.Select(Function(c) String.Join(" ", c.xTime.Zip(c.yThawDepth, Function(t, d) $"({t},{Math.Round(d, 3)})").Distinct())).ToList()
            Assert.Equal(2, curves.Count)
            Assert.Contains("(1,3) (2,2.5) (3,2)", curves)
            Assert.Contains("(1,7.5) (2,7) (3,6.5)", curves)
        Next
    End Sub

    <Fact>
    Public Sub TwoValuesStraddlingTheThawTemperatureGiveOneCrossing()
        Dim td As New TempData(10, 0) With {.DepthData = New List(Of Double) From {2, 4}, .cld = New List(Of Double) From {1, -1}, .ThawTemp = 0}
        Assert.Equal({3.0}, td.ThawPointList)
    End Sub

    <Fact>
    Public Sub EntireModelRangeKeepsTheCrossingOfTheFirstStep()
        Dim basePath As String = Path.Combine(Path.GetTempPath(), "thaw-" & Guid.NewGuid().ToString("N"))
        For n As Integer = 1 To 3
            Dim lines As New List(Of String) From {"Time: " & n, "{", "}"}
            For d As Integer = 0 To 10
                lines.Add((d + 1) & " " & (d - 7.5 + 2 * (n - 1)).ToString(Globalization.CultureInfo.InvariantCulture) & " 0 " & d)
            Next
            File.WriteAllLines(basePath & "_" & n & ".txt", lines)
        Next

        ' no bounds given: the whole model's depth range (0 to 10) is taken from the first step
        Dim tf As New ThawFronts() With {.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V, .StartTime = 1, .FinalTime = 3, .ThawTemp = 0.0,
                                         .ElevationOption = GeneralDEF.ELEVATIONPLOT_RANGE_OPTIONS.ENTIREMODEL}
        tf.PathToDataFile = basePath
        tf.DetThawFront()

        Dim curve = tf.ThawContour(0).xTime.Zip(tf.ThawContour(0).yThawDepth, Function(t, d) (t, Math.Round(d, 3))).Distinct().ToList()
        Assert.Equal({(1.0, 7.5), (2.0, 5.5), (3.0, 3.5)}, curve)
    End Sub

    <Fact>
    Public Sub JohansonLRGAndExpressionConductivitiesFollowAChangeOfUnits()
        ' W/(m·K) per second to per day is a factor of 86400, for the LRG lab values and for an entered expression alike.
        Dim tc As New Materials.SVHeat.ThermalConductivityProperties With {.CondMethod = Materials.SVHeat.COND_METHOD.Johanson_LRG}
        tc.JohansonLRGConductivity.DryLabConductivity = 0.5
        tc.ExpressionConductivity.Expression = "2"
        tc.ConvertUnit(GeneralDEF.UNIT_TYPE.METRIC, "s", GeneralDEF.UNIT_TYPE.METRIC, "day")
        Assert.Equal(43200.0, tc.JohansonLRGConductivity.DryLabConductivity.Value, 3)
        Assert.Equal(172800.0, Double.Parse(tc.ExpressionConductivity.Expression), 0)
    End Sub

End Class
