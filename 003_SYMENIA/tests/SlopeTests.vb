Imports System.IO
Imports Xunit
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.EvneRa.Common

Public Class SlopeTests

    <Fact>
    Public Sub TrialSlipFileWritesAndReadsBackTheSlips()
        Dim svaPath As String = Path.Combine(Path.GetTempPath(), "trials-" & Guid.NewGuid().ToString("N") & ".sva")
        Dim slips As New List(Of Slope_DEF.OneSlipSurface)
        For i As Integer = 0 To 2
            Dim s As New Slope_DEF.OneSlipSurface With {.ValidFOS = True, .blnCircle = True, .FactorOfSafety = 1.25F + i,
                .FOS_Lowest = 1.1F, .IterationIndex = i, .SlipRadius = 10.5 + i}
            s.centerPoint = New SIMPLE_2D_POINT_D(3.0 + i, 20.0)
            s.leftUp = New SIMPLE_2D_POINT_D(-1.0, 12.0)
            slips.Add(s)
        Next
        Dim writer As New TrialSlipWriter(svaPath)
        writer.Add(7, slips)
        writer.Write()

        Dim reader As New TrialSlipReader(svaPath)
        Assert.True(reader.Read())
        Assert.Single(reader.Groups2d)
        Assert.Equal(7, reader.Groups2d(0).Item1)
        Dim back As List(Of Slope_DEF.OneSlipSurface) = reader.Groups2d(0).Item2
        Assert.Equal(3, back.Count)
        Assert.Equal(3.25F, back(2).FactorOfSafety, 3)
        Assert.Equal(12.5, back(2).SlipRadius, 3)
        Assert.Equal(5.0, back(2).centerPoint.X, 3)
        Assert.Equal(2, back(2).IterationIndex)
    End Sub

    <Fact>
    Public Sub RandomFieldIsSeededAndKeepsTheMeanOfALogNormalProperty()
        ' the soil's probability arrays are sized for the slope program
        Dim software = SYMENIA.GlobalSettings.SoftwareID
        SYMENIA.GlobalSettings.SoftwareID = SYMENIA.GlobalSettings.SYMENIA_SOFTWARE.EVNERA
        Try
            Dim settings As New RFEM.RandomField_Settings With {.nGridX = 12, .nGridY = 12, .dx = 1, .dy = 1}
            Dim variability As New Slope_DEF.SPATIAL_VARIABILITY With {.Distance = 2.0}
            Dim soil As New SYMENIA.SVSFEModels.Materials.OneSoil(Guid.NewGuid()) With {.ProbStatData = New SYMENIA.SVSFEModels.GeneralDEF.PROB_STAT_DATA}
            soil.ProbStatData.blnRandomFieldPropertyChecked(0) = True
            soil.ProbStatData.RandomFieldParameters(0) = New RFEM.RandomField_Parameters With {.method = RFEM.DISTRIBUTION_METHOD_RFEM.LogNormal, .mean = 30, .SDeviation = 6}
            Dim soils As New List(Of SYMENIA.SVSFEModels.Materials.OneSoil) From {soil}

            Assert.True(RFEM.HasValidFieldProperties(soils))
            Assert.True(RFEM.Generate_Random_Fields(500, soils, variability, settings))
            Dim field1 = soil.ProbStatData.RandomFieldParameters(0).Parafld.Cast(Of Double).ToList()
            Assert.True(field1.All(Function(v) v > 0))
            Assert.InRange(field1.Average(), 24.0, 36.0)

            Assert.True(RFEM.Generate_Random_Fields(500, soils, variability, settings))
            Assert.Equal(field1, soil.ProbStatData.RandomFieldParameters(0).Parafld.Cast(Of Double).ToList())
        Finally
            SYMENIA.GlobalSettings.SoftwareID = software
        End Try
    End Sub

End Class
