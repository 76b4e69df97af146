Imports System.IO
Imports System.Reflection
Imports Xunit
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.Materials

Public Class FlexPDETests

    <Fact>
    Public Sub VersionProbe_ReadsTheSolversVersionLineAndFindsNoLicensedEdition()
        If GlobalSettings.SYMENIA_Config Is Nothing Then GlobalSettings.SYMENIA_Config = New SYMENIABaseClass.SYMENIAGlobalConfig
        Assert.Equal(7, GlobalSettings.SYMENIA_Config.FlexPDE_Version)
        ' The run GlobalSettings makes on the test-license.pde shipped beside the program (under the test host that
        ' file is looked for in the SDK's folder): "FlexPDE7 /S <copy>.pde", which writes the debug file in Documents.
        Dim pde As String = Path.Combine(Path.GetTempPath(), "test-license-" & Guid.NewGuid().ToString("N") & ".pde")
        File.WriteAllText(pde, "TITLE 'licence test'")
        Dim debugFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "FlexPDE7user", "FlexPDE7_debug.txt")
        Try
            Using solver As Process = Process.Start(New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FlexPDE7.exe"), " /S """ & pde & """") With {.UseShellExecute = False})
                Assert.True(solver.WaitForExit(10000))
            End Using

            GlobalSettings.ReadFlexPDEVersionFromFile()

            Assert.Equal(File.ReadLines(debugFile).First(), GlobalSettings.GetFlexPDEVersionString())
            Assert.Equal("7.00", GlobalSettings.GetFlexPDEVersion())
            Assert.True(GlobalSettings.IsFlexPDE_64Bit())
            ' An edition other than Professional is not licensed, in no dimension, and is no trial.
            Assert.False(GlobalSettings.IsFlexPDEAuthorized())
            Assert.False(GlobalSettings.IsFlexPDE2DAuthorized() OrElse GlobalSettings.IsFlexPDE3DAuthorized())
            Assert.Equal(-1, GlobalSettings.GetFlexPDETrialRemaining())
        Finally
            File.Delete(pde)
            File.Delete(debugFile)
        End Try
    End Sub

    <Fact>
    Public Sub DefaultPlotsOfATransientModelIncludeSaturationAndTheLegend()
        If GlobalSettings.SYMENIA_Config Is Nothing Then GlobalSettings.SYMENIA_Config = New SYMENIABaseClass.SYMENIAGlobalConfig
        ' A transient 2D FlexPDE model made by the program's own blank-model builder, with two soils
        ' (with their volume-mass properties and an SWCC) in the regions Base and Cover.
        Dim create = GetType(CalroTec.Importers.ImportGSIFile).GetMethod("CreateBlankModel", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim model = CType(create.Invoke(Nothing, New Object() {"dam", GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION, True, 10.0F,
                                                                GlobalSettings.SOLVER.FlexPDE, GeneralDEF.UNIT_TYPE.METRIC, "day"}), Model.LanroRenModel)
        Dim ds = model.svFEModelDataSource
        ds.RegionInfoList.Clear()
        For Each name In {"Base", "Cover"}
            Dim soil As New OneSoil(ds) With {.SoilIndex = ds.GetUniqueIndexID(), .SoilName = name & " soil"}
            soil.SoilSettings_General.SpecificGravity = 2.7 : soil.SoilSettings_General.VoidRatio = 0.8 : soil.SoilSettings_General.satVWC = 0.8 / 1.8
            soil.SoilSettings_SVFlux.swccMethod = SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing
            ds.SoilInfoList.Add(soil)
            Dim region As New OneRegion With {.RegionID = ds.RegionInfoList.Count + 1, .RegionName = name, .RegionSoilIndex = soil.SoilIndex}
            Dim outline As New OneRegionPolygon(ds)
            Dim y0 As Double = If(name = "Base", 0.0, 5.0)
            For Each xy In {(0.0, y0), (10.0, y0), (10.0, y0 + 5), (0.0, y0 + 5)}
                outline.AppendPoint(ds, xy.Item1, xy.Item2)
            Next
            region.PolygonList.Add(outline)
            ds.RegionInfoList.Add(region)
        Next
        SYMENIAOutputSettings.AutoAdd_DefaultPlots(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, model)
        Dim plots = ds.OutputSettings.PlotSettingList.Cast(Of GeneralDEF.PLOT_SETTINGS)().ToList()
        Dim titles = plots.Select(Function(p) p.Title).ToList()
        Assert.Contains("Sat - Base", titles)
        Assert.Contains("Sat - Cover", titles)
        ' Once the legend and the model properties plot are deleted, the next pass puts the legend back and
        ' asking for the properties plot makes it again.
        For Each p In plots.Where(Function(q) q.PlotType = GeneralDEF.PLOT_TYPES.VariableLegend OrElse q.PlotType = GeneralDEF.PLOT_TYPES.Problem_Properties)
            ds.OutputSettings.PlotSettingList.Remove(p)
        Next
        Dim added As Boolean = False
        SYMENIAOutputSettings.AutoAdd_DefaultPlots(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, model, added)
        Assert.True(added)
        Assert.Single(ds.OutputSettings.PlotSettingList.Cast(Of GeneralDEF.PLOT_SETTINGS)(), Function(p) p.PlotType = GeneralDEF.PLOT_TYPES.VariableLegend)
        Assert.Equal(GeneralDEF.PLOT_TYPES.Problem_Properties, SYMENIAOutputSettings.Get_PlotModelProperties(ds).PlotType)
    End Sub

End Class
