Imports System.IO
Imports Xunit
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels

Public Class SlideConverterTests

    ''' <summary>A new 2D slope model with one region, one soil and one slip circle, as the conversion's template.</summary>
    Private Shared Function WriteTemplate(file As String) As String
        Dim m As New LanroRenModel With {.viewTemplate = New View.LanroRenTemplate, .svFEModelDataSource = New SYMENIAFrontEndModelSource With {.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION}}
        Dim fe As SYMENIAFrontEndModelSource = m.svFEModelDataSource
        fe.ModelProcessDetailsList.Add(GlobalSettings.SYMENIA_SOFTWARE.EVNERA)
        fe.GlobalModelSettings = New SVSFEModelSettings(fe.ModelProcessDetailsList)
        fe.GlobalModelSettings.SlopeAnalysisSettings = New SVSFEModels.EvneRa.Common.AnalysisSettings
        fe.slpSlope2D = New SVSFEModels.EvneRa.S2D.Model.Slope2D
        fe.slpSlope2D.CenterAndRadiusSlipSurfaceList = New List(Of SVSFEModels.EvneRa.Common.Slope_DEF.Circular_Surface) From {New SVSFEModels.EvneRa.Common.Slope_DEF.Circular_Surface}
        fe.SoilInfoList.Add(New Materials.OneSoil(Guid.NewGuid()) With {.SoilName = "template", .SoilIndex = 1})
        Dim poly As New OneRegionPolygon(fe)
        For Each p In {(0.0, 0.0), (1.0, 0.0), (1.0, 1.0), (0.0, 1.0)}
            poly.AppendPoint(fe, p.Item1, p.Item2)
        Next
        Dim rgn As New OneRegion With {.RegionID = 1, .RegionName = "R1", .RegionSoilIndex = 1}
        rgn.PolygonList.Add(poly)
        fe.RegionInfoList.Add(rgn)
        m.Write(file)
        Return file
    End Function

    <Fact(Skip:="The converter edits a template .svm of an older file form (points as x/y child elements, Model_Bounding_Box, " &
        "AxisXinfo, One_Initial_Condition); this version writes points as attributes, and older files are read through upgrade " &
        "stylesheets whose content is absent (identity placeholders in My.Resources), so no template can be had here")>
    Public Sub ConvertsASlideModelIntoTheTemplateModel()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "SlideConverterTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim svm As String = WriteTemplate(Path.Combine(dir, "dam.svm"))
        ' A 30 x 10 block of one soil, cut into two triangles.
        Dim sli As String = Path.Combine(dir, "dam.sli")
        File.WriteAllLines(sli, {"Model Description:", "version: 6.0", "units: metric", "gammaw: 9.81", "direction: left to right", "methods: 2",
            "maxiter: 50", "tolerance: 0.005", "mode: 0", "circularsearch: 0", "nummaterials: 1", "numanchors: 0", "with_ru: 0", "water: hu",
            "probability_analysis: 0", "design_selection: 0", "seismic: 0", "seismicv: 0", "maxnegporepressure: 0", "usemaxnegporepressure: 0",
            "Vertices:", "1 x: 0 y: 0", "2 x: 30 y: 0", "3 x: 30 y: 10", "4 x: 0 y: 10",
            "Cells:", "1 vertices: [1,2,3] material: clay", "2 vertices: [1,3,4] material: clay",
            "Slope Limits:", "x1: 0 y1: 10 x2: 30 y2: 10",
            "Geometry Info:", "h1", "h2", "h3", "0 0 0,0 0 0 1", "0 0 30,0 0 0 1", "0 0 30,10 0 0 1", "0 1 0,10 0 0 1",
            "Material Types:", "clay = type: 0 k: 1 wtable: 1 c: 12 phi: 28 uw: 19 hutype: 0 withru: 0",
            "Material Properties:", "clay red: 200 green: 150 blue: 100",
            "Circular Analysis:", "slices: 30",
            "Grid Search:", "x rinc: 10 composite: 0 reverse_curvature: 0",
            "Tension Crack:", "Centers:", "Grids:", "Water Table:", "Piezos:", "Drawdown Line:", "Forces:", "Surfaces:", "Anchors:", "Anchor Types:"})

        Dim converter As New SlideConverter.ImportSlideFile
        converter.ConvertSlideFile(sli, svm)

        Dim back As New LanroRenModel
        back.Read(svm)
        Dim soil As Materials.OneSoil = back.svFEModelDataSource.SoilInfoList.Single()
        Assert.Equal("clay", soil.SoilName)
        Assert.Equal(12.0, soil.SoilSettings_General.Cohesion, 6)
        Assert.Equal(28.0, soil.SoilSettings_General.FrictionAngle, 6)
        Dim region As OneRegion = back.svFEModelDataSource.RegionInfoList.Cast(Of OneRegion).Single()
        Assert.Equal(soil.SoilIndex, region.RegionSoilIndex)
        Dim pts = region.PolygonList(0).pVertex.Take(region.PolygonList(0).nVertex).ToList()
        Assert.Equal({0.0, 30.0, 30.0, 0.0}, pts.Select(Function(p) CDbl(p.X)).ToArray())
        Assert.Equal({0.0, 0.0, 10.0, 10.0}, pts.Select(Function(p) CDbl(p.Y)).ToArray())
    End Sub

End Class
