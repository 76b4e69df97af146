Imports System.IO
Imports Xunit
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels

''' <summary>
''' Converts a Slide text model into a saved model file and reads the result back, and separately
''' drives the private material parser.
''' </summary>
Public Class SlideConverterTests

    <Fact>
    Public Sub ConvertsASlideModelThroughTheShippedTemplate()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "SlideConverterTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' The template ships beside SYMENIA.dll; the converter overwrites the copy it is given with the converted model.
        Dim svm As String = Path.Combine(dir, "dam.svm")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SlideConverter", "Template.svm"), svm)
        ' A 40 m slope: sand below y = 5 in three cells, clay above it rising from the toe (0,5) to the crest (20,12) in three
        ' cells, and a water table through vertex 8 (20,8).
        Dim sli As String = Path.Combine(dir, "dam.sli")
        ' Vertex numbers are one-based, so cell 2's [1,3,5] is (0,0), (40,5) and (20,5). Each
        ' Material Types line gives cohesion c, friction angle phi and unit weight uw.
        File.WriteAllLines(sli, {"Model Description:", "version: 6.0", "units: metric", "gammaw: 9.81", "direction: left to right", "methods: 2",
            "maxiter: 50", "tolerance: 0.005", "mode: 0", "circularsearch: 0", "nummaterials: 2", "numanchors: 0", "with_ru: 0", "water: hu",
            "probability_analysis: 0", "design_selection: 0", "seismic: 0", "seismicv: 0", "maxnegporepressure: 0", "usemaxnegporepressure: 0",
            "Vertices:", "1 x: 0 y: 0", "2 x: 40 y: 0", "3 x: 40 y: 5", "4 x: 0 y: 5", "5 x: 20 y: 5", "6 x: 40 y: 12", "7 x: 20 y: 12", "8 x: 20 y: 8",
            "Cells:", "1 vertices: [1,2,3] material: sand", "2 vertices: [1,3,5] material: sand", "3 vertices: [1,5,4] material: sand",
            "4 vertices: [4,5,7] material: clay", "5 vertices: [5,3,6] material: clay", "6 vertices: [5,6,7] material: clay",
            "Slope Limits:", "x1: 0 y1: 5 x2: 40 y2: 12",
            "Geometry Info:", "h1", "h2", "h3", "0 0 0,0 0 0 1", "0 0 40,0 0 0 1", "0 0 40,5 0 0 1", "0 0 40,12 0 0 1", "0 0 20,12 0 0 1", "0 1 0,5 0 0 1",
            "0 0 0,5 0 0 1", "0 0 20,5 0 0 1", "0 1 40,5 0 0 1",
            "Material Types:", "clay = type: 0 k: 1 wtable: 1 c: 12 phi: 28 uw: 19 hutype: 0 withru: 0", "sand = type: 0 k: 1 wtable: 1 c: 0 phi: 35 uw: 20 hutype: 0 withru: 0",
            "Material Properties:", "clay red: 200 green: 150 blue: 100", "sand red: 250 green: 220 blue: 120",
            "Circular Analysis:", "slices: 25",
            "Grid Search:", "x rinc: 8 composite: 0 reverse_curvature: 0",
            "Water Table:", "1 vertices: [4,8,6]",
            "Tension Crack:", "Centers:", "Grids:", "Piezos:", "Drawdown Line:", "Forces:", "Surfaces:", "Anchors:", "Anchor Types:"})

        Dim converter As New SlideConverter.ImportSlideFile
        converter.ConvertSlideFile(sli, svm)

        Dim model As New LanroRenModel
        ' The conversion is checked as saved, by reading the .svm back rather than looking inside
        ' the converter.
        model.Read(svm)
        Dim fe As SYMENIAFrontEndModelSource = model.svFEModelDataSource
        Dim points = Function(p As OneRegionPolygon) String.Join(" ", p.pVertex.Select(Function(v) $"({v.X},{v.Y})"))
        ' Each region finds its soil through SoilIndex = RegionSoilIndex. Single throws if a
        ' region has no matching soil or more than one.
        Dim regions = fe.RegionInfoList.Cast(Of OneRegion).Select(Function(r)
                                                                      Dim soil = fe.SoilInfoList.Cast(Of Materials.OneSoil).Single(Function(s) s.SoilIndex = r.RegionSoilIndex)
                                                                      Dim g = soil.SoilSettings_General
                                                                      Return $"{points(r.PolygonList(0))} {soil.SoilName} {g.Cohesion} {g.FrictionAngle} {g.UnitWeight}"
                                                                  End Function).ToList()
        ' The six cells merge into one region per material.
        Assert.Equal(2, regions.Count)
        ' The three sand cells join into one outline that keeps (20, 5), where the clay meets it.
        ' Its strength comes from the sand line: c 0, phi 35, uw 20.
        Assert.Contains("(0,0) (40,0) (40,5) (20,5) (0,5) sand 0 35 20", regions)
        Assert.Contains("(0,5) (20,5) (40,5) (40,12) (20,12) clay 12 28 19", regions)
        With fe.slpSlope2D.SlopeLimit
            ' Because the file gives limits, the defaults are off, and the left and right points
            ' are (x1, y1) and (x2, y2).
            Assert.Equal("False (0,5) (40,12)", $"{ .blnUseDefaults} ({ .firstPtL.X},{ .firstPtL.Y}) ({ .firstPtR.X},{ .firstPtR.Y})")
        End With
        ' Water table vertices [4,8,6] give (0,5), (20,8) and (40,12).
        Assert.Equal("(0,5) (20,8) (40,12)", points(fe.WaterTable2DInfoList.Cast(Of OneFeature).Single().Polyline))
    End Sub

    <Fact>
    Public Sub RapidDrawdownStaysOffForASoilWhoseUndrainedSettingIsZero()
        Dim lines As New List(Of String) From {
            "clay = type: 0 k: 1 wtable: 1 c: 12 phi: 28 uw: 19 hutype: 0 withru: 0 rd_undrained: 0 rd_type: 0 rd_cr: 5 rd_phir: 20",
            "silt = type: 0 k: 1 wtable: 1 c: 8 phi: 30 uw: 19 hutype: 0 withru: 0 rd_undrained: 1 rd_type: 0 rd_cr: 5 rd_phir: 20"}
        ' GetMaterialTypes is private, so it is called through reflection on a fresh converter,
        ' with the two material lines and a new model description.
        GetType(SlideConverter.ImportSlideFile).GetMethod("GetMaterialTypes", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(New SlideConverter.ImportSlideFile, New Object() {lines, New SlideConverter.ModelDescription})
        ' convertedSoilArray is Shared, so the result is read from the class, in the order the
        ' lines were given.
        Dim rdd = SlideConverter.ImportSlideFile.convertedSoilArray.Select(Function(s) s.aSlopeSoil.MaterialStrength.MorhCoulomb.blnApplyRapidDD)
        ' rd_undrained 0 leaves rapid drawdown off for the clay, and 1 turns it on for the silt.
        Assert.Equal({False, True}, rdd)
    End Sub

End Class
