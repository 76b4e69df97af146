Imports System.IO
Imports System.Xml
Imports Xunit
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa.Common

Public Class SlideConverterTests

    ''' <summary>A 2D slope model (one region, soil, slip circle, initial condition, search grid, tension crack) as the conversion's
    ''' template, with the nodes the converter's XPath edits in the older form it selects: points as x/y/z/Key child elements
    ''' (which this version's reader skips) and a Model_Bounding_Box.</summary>
    Private Shared Function WriteTemplate(file As String) As String
        Dim m As New LanroRenModel With {.viewTemplate = New View.LanroRenTemplate, .svFEModelDataSource = New SYMENIAFrontEndModelSource With {.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION}}
        Dim fe As SYMENIAFrontEndModelSource = m.svFEModelDataSource
        fe.ModelProcessDetailsList.Add(GlobalSettings.SYMENIA_SOFTWARE.EVNERA)
        fe.GlobalModelSettings = New SVSFEModelSettings(fe.ModelProcessDetailsList) With {.SlopeAnalysisSettings = New AnalysisSettings}
        fe.slpSlope2D = New SVSFEModels.EvneRa.S2D.Model.Slope2D With {.TensionCracks = New Slope_DEF.TensionCrack,
            .CenterAndRadiusSlipSurfaceList = New List(Of Slope_DEF.Circular_Surface) From {New Slope_DEF.Circular_Surface},
            .CenterRadiusGrid = New Slope_DEF.CenterRadiusSurfaceGrid With {.CenterGrid = New Slope_DEF.Grid, .RadiusGrid = New Slope_DEF.Grid}}
        fe.InitialConditionSettings.InitialConditionList.Add(New SYMENIAInitialConditions.INITIAL_CONDITIONS)
        fe.SoilInfoList.Add(New Materials.OneSoil(Guid.NewGuid()) With {.SoilName = "template", .SoilIndex = 1})
        Dim poly As New OneRegionPolygon(fe)
        poly.AppendPoint(fe, 0.0, 0.0)
        Dim rgn As New OneRegion With {.RegionID = 1, .RegionName = "template", .RegionSoilIndex = 1}
        rgn.PolygonList.Add(poly)
        fe.RegionInfoList.Add(rgn)
        m.Write(file)
        Dim doc As New XmlDocument
        doc.Load(file)
        For Each pt As XmlNode In doc.SelectNodes("//Points/P | //SlopeLimit/firstPtL | //SlopeLimit/firstPtR | //C/LeftPoint | //C/RightPoint")
            For Each n In {"Key", "z", "y", "x"}
                pt.PrependChild(doc.CreateElement(n)).InnerText = "0"
            Next
        Next
        Dim box As XmlElement = doc.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model").AppendChild(doc.CreateElement("Model_Bounding_Box"))
        For Each a In {"x0", "y0", "z0", "x1", "y1", "z1"}
            box.SetAttribute(a, "0")
        Next
        doc.Save(file)
        Return file
    End Function

    Private Shared Function Texts(node As XmlNode, xpath As String) As String
        Return String.Join(" ", node.SelectNodes(xpath).Cast(Of XmlNode).Select(Function(n) n.InnerText))
    End Function

    <Fact>
    Public Sub ConvertsASlideModelIntoTheTemplateModel()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "SlideConverterTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim svm As String = WriteTemplate(Path.Combine(dir, "dam.svm"))
        ' A 30 x 10 slope: sand below y = 5, clay above, each layer cut into two triangles.
        Dim sli As String = Path.Combine(dir, "dam.sli")
        File.WriteAllLines(sli, {"Model Description:", "version: 6.0", "units: metric", "gammaw: 9.81", "direction: left to right", "methods: 2",
            "maxiter: 50", "tolerance: 0.005", "mode: 0", "circularsearch: 0", "nummaterials: 2", "numanchors: 0", "with_ru: 0", "water: hu",
            "probability_analysis: 0", "design_selection: 0", "seismic: 0", "seismicv: 0", "maxnegporepressure: 0", "usemaxnegporepressure: 0",
            "Vertices:", "1 x: 0 y: 0", "2 x: 30 y: 0", "3 x: 30 y: 10", "4 x: 0 y: 10", "5 x: 0 y: 5", "6 x: 30 y: 5",
            "Cells:", "1 vertices: [1,2,6] material: sand", "2 vertices: [1,6,5] material: sand", "3 vertices: [5,6,3] material: clay", "4 vertices: [5,3,4] material: clay",
            "Slope Limits:", "x1: 0 y1: 10 x2: 30 y2: 10",
            "Geometry Info:", "h1", "h2", "h3", "0 0 0,0 0 0 1", "0 0 30,0 0 0 1", "0 0 30,5 0 0 1", "0 0 30,10 0 0 1", "0 0 0,10 0 0 1", "0 1 0,5 0 0 1", "0 0 0,5 0 0 1", "0 1 30,5 0 0 1",
            "Material Types:", "clay = type: 0 k: 1 wtable: 1 c: 12 phi: 28 uw: 19 hutype: 0 withru: 0", "sand = type: 0 k: 1 wtable: 1 c: 0 phi: 35 uw: 20 hutype: 0 withru: 0",
            "Material Properties:", "clay red: 200 green: 150 blue: 100", "sand red: 250 green: 220 blue: 120",
            "Circular Analysis:", "slices: 30",
            "Grid Search:", "x rinc: 10 composite: 0 reverse_curvature: 0",
            "Tension Crack:", "Centers:", "Grids:", "Water Table:", "Piezos:", "Drawdown Line:", "Forces:", "Surfaces:", "Anchors:", "Anchor Types:"})

        Dim converter As New SlideConverter.ImportSlideFile
        converter.ConvertSlideFile(sli, svm)

        ' The template XML the converter edited and saved (still held in MyXML), then the file its model wrote over it.
        Dim fe As XmlNode = SlideConverter.ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model")
        Assert.Equal("30", Texts(fe, "Model_Configurations/EvneRa_Analysis_Settings/NumberOfSlices"))
        Assert.Equal("false 0 10 30 10", Texts(fe, "slpSlope2D/SlopeLimit/blnUseDefaults | slpSlope2D/SlopeLimit/*[self::firstPtL or self::firstPtR]/*[self::x or self::y]"))
        Assert.Equal("R1 R2", Texts(fe, "Regions/Region/RegionName"))
        Assert.Equal("0 30 30 0 0 30 30 0", Texts(fe, "Regions/Region/Region_Polygons/Polygon/Points/P/x"))
        Assert.Equal("0 0 5 5 5 5 10 10", Texts(fe, "Regions/Region/Region_Polygons/Polygon/Points/P/y"))
        Dim written As New XmlDocument
        written.Load(svm)
        For Each r In {(0, "sand 0 35 20"), (1, "clay 12 28 19")}
            Dim soil As XmlNode = written.SelectSingleNode("//Soils/Soil[@ID='" & fe.SelectNodes("Regions/Region/SoilID_2D")(r.Item1).InnerText & "']")
            Assert.Equal(r.Item2, Texts(soil, "SoilName | SoilSettings_General/*[self::Cohesion or self::FrictionAngle or self::UnitWeight]"))
        Next
    End Sub

End Class
