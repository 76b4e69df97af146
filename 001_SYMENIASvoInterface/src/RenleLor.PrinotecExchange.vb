Imports System.IO
Imports System.Runtime.CompilerServices
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIABaseClass
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF
Imports SYMENIA.Model
Imports SYMENIA.NetApi

<Assembly: InternalsVisibleTo("SYMENIASvoInterface.Tests")>
<Assembly: Reflection.AssemblyFileVersion("21.1.0.0")>

Partial Module RenleLor

    ''' <summary>
    ''' The importer, run beside PRINOTEC. The first argument picks the direction: "toprinotec"
    ''' sends an LE model, picked in frmLoadFromRenleLorProject, into a new PRINOTEC project;
    ''' "fromprinotec" makes an LE model of the open PRINOTEC project and saves it where
    ''' frmSaveToRenleLorProject says. An optional second argument "host:port" names the scripting
    ''' server (localhost:10000 by default). Messages of the run go to the console.
    ''' </summary>
    <STAThread>
    Function Main(args As String()) As Integer
        Application.EnableVisualStyles()
        GlobalSettings.SYMENIA_Config = New SYMENIAGlobalConfig()
        ' The project database the dialogs and LoadModel read, opened as the manager opens it, which
        ' makes its tables where the file is new.
        SVManagerDBFunctions.SQLite = New SQLiteDBFunctions(GlobalSettings.SYMENIA_Config.ProjectDatabaseName, GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER)
        ChangeUICultureToPRINOTECCulture()
        ' The words of the messages and the question the API shows.
        With Plax
            .PRINOTECProjectNotEmpty = My.Resources.ModelImporterStrings.PRINOTECProjectNotEmpty
            .TimeUnitNotSupported = My.Resources.ModelImporterStrings.TimeUnitNotSupported
            .WarningString = My.Resources.ModelImporterStrings.WarningWord
            .ErrorString = My.Resources.ModelImporterStrings.ErrorWord
            .InfoString = My.Resources.ModelImporterStrings.InfoWord
            .ConversionNotCopied = My.Resources.ModelImporterStrings.ConversionNotCopied
            .ConversionNoAlternativeForModel = My.Resources.ModelImporterStrings.ConversionNoAlternativeForModel
            .ConversionNotAllParametersIncludedUnsaturated = My.Resources.ModelImporterStrings.ConversionNotAllParametersIncludedUnsaturated
            .ConversionTotalStressApproachUndrained = My.Resources.ModelImporterStrings.ConversionTotalStressApproachUndrained
            .ConversionTotalStressApproachUndrainedTopLayer = My.Resources.ModelImporterStrings.ConversionTotalStressApproachUndrainedTopLayer
            .ConversionTotalStressApproachSHANSEP = My.Resources.ModelImporterStrings.ConversionTotalStressApproachSHANSEP
            .ConversionFrictionalUndrained = My.Resources.ModelImporterStrings.ConversionFrictionalUndrained
            .ConversionHoekBrown = My.Resources.ModelImporterStrings.ConversionHoekBrown
            .ConversionGeogrid = My.Resources.ModelImporterStrings.ConversionGeogrid
            .ConversionN2NAnchor = My.Resources.ModelImporterStrings.ConversionN2NAnchor
            .ConversionEmbeddedBeam = My.Resources.ModelImporterStrings.ConversionEmbeddedBeam
            .ConversionGeogridMat = My.Resources.ModelImporterStrings.ConversionGeogridMat
            .ConversionN2NAnchorMat = My.Resources.ModelImporterStrings.ConversionN2NAnchorMat
        End With
        Try
            If args.Length > 1 Then
                Dim server = args(1).Split(":"c)
                Plax.Host = server(0)
                If server.Length > 1 Then Plax.Port = CInt(server(1))
            End If

            Dim results As List(Of String)
            Select Case If(args.Length > 0, args(0).ToLowerInvariant(), "")
                Case "toprinotec"
                    Using dlg As New frmLoadFromRenleLorProject
                        If dlg.ShowDialog() <> DialogResult.OK Then Return 1
                        results = ExportToPrinotec(dlg.GetSelectedFileName())
                    End Using
                Case "fromprinotec"
                    Using dlg As New frmSaveToRenleLorProject
                        If dlg.ShowDialog() <> DialogResult.OK Then Return 1
                        results = ImportFromPrinotec(dlg.GetSelectedFileName(), dlg.GetSelectedProject())
                    End Using
                Case Else
                    Console.Error.WriteLine("Usage: SYMENIASvoInterface toprinotec|fromprinotec [host:port]")
                    Return 2
            End Select
            results.ForEach(AddressOf Console.WriteLine)
            Return If(results.Any(Function(line) line.StartsWith("FAIL") OrElse line.StartsWith("ABORT") OrElse line.StartsWith("3D") OrElse
                                             line.StartsWith("ERROR", StringComparison.OrdinalIgnoreCase)), 1, 0)
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        Finally
            RestoreOriginalUICulture()
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the front-end entities of a loaded model, each step on what the one before made.
    ''' </summary>
    Private Sub Recalculate(model As LanroRenModel)
        PopulateDefaultGeometry(model)
        RecalculateGeometry(model)
        RecalculateModel(model)
        RecalculateMyBase(model)
    End Sub

    ''' <summary>
    ''' LE model into PRINOTEC: a new 2D project gets the model's units, one polygon per region with
    ''' the region's soil as its material, the water tables and piezometric lines, the loads and the
    ''' supports; then it is meshed, calculated and saved beside the model file under the model's
    ''' name. Returns the messages of the run.
    ''' </summary>
    Function ExportToPrinotec(fileName As String) As List(Of String)
        Dim results As New List(Of String)
        Dim model As New LanroRenModel
        LoadModel(fileName, model)
        Dim ds = model.svFEModelDataSource

        Dim msg = Plax.SessionNew(GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION, False)
        If msg <> "OK" Then
            results.Add(msg)
            Return results
        End If
        msg = Plax.SetPrinotecModelUnits(ds.GlobalModelSettings.UnitType, ds.GlobalModelSettings.UnitS.time)
        If msg <> "OK" Then results.Add(msg)

        ' The server makes one soil per polygon, in the order the polygons are sent.
        Dim polygons = ds.RegionInfoList.Cast(Of OneRegion)().Where(Function(r) r.GetPolygonCount() > 0 AndAlso r.GetOnePolygon(0).nVertex > 0).ToList()
        Plax.CreatePrinotecPolygons(polygons.Select(Function(r) ToPolygon2d(r.GetOnePolygon(0))))
        For i = 0 To polygons.Count - 1
            Dim soil = ds.SoilByKey(polygons(i).RegionSoilIndex)
            If soil IsNot Nothing AndAlso Plax.CreatePrinotecSoilMaterial(soil, results) IsNot Nothing Then
                Plax.SetMaterialWithRetry(i, soil.SoilName)
            End If
        Next

        Dim waterLineRefused As String = Plax.ErrorString.ToUpper() + ": " + My.Resources.ModelImporterStrings.WaterLineRefused
        For Each line As OneFeature In If(ds.WaterTable2DInfoList, New ArrayList)
            If Not Plax.SetPrinotecWaterTable(ToPolygon2d(line.Polyline), False) Then results.Add(waterLineRefused)
        Next
        For Each line As OneFeature In If(ds.WaterTable2DInfoList_Final, New ArrayList)
            If Not Plax.SetPrinotecWaterTable(ToPolygon2d(line.Polyline), True) Then results.Add(waterLineRefused)
        Next
        For i = 0 To If(ds.Piezoline2DInfoList Is Nothing, 0, ds.Piezoline2DInfoList.Count) - 1
            Dim line = DirectCast(ds.Piezoline2DInfoList(i), OneFeature)
            If Not Plax.SetPrinotecPiezometricLine(ToPolygon2d(line.Polyline), (i + 1).ToString()) Then results.Add(waterLineRefused)
        Next

        Dim slope = ds.slpSlope2D
        ' Loads act at Anglefrom degrees from the horizontal.
        For Each load In If(slope.LineLoadList, New List(Of LineLoad))
            Dim angle = load.Anglefrom * Math.PI / 180
            Plax.CreatePointLoad(load.ActingPoint, load.Magnitude * Math.Sin(angle), load.Magnitude * Math.Cos(angle))
        Next
        For Each load In If(slope.DistributedLoadList, New List(Of DistributedLoad))
            Dim angle = load.Anglefrom * Math.PI / 180
            Plax.CreateLineLoad(load.ActingPoint_S, load.ActingPoint_E, load.MagnitudeOfSP * Math.Cos(angle), load.MagnitudeOfSP * Math.Sin(angle),
                                load.MagnitudeOfEP * Math.Cos(angle), load.MagnitudeOfEP * Math.Sin(angle), load.blnConstantChecked)
        Next

        For Each support In If(slope.SupportList, New List(Of SUPPORT))
            Dim prop = slope.supportPropertyList.First(Function(p) p.supportPropertyID = support.PropertyID)
            Dim material = Plax.CreatePrinotecSupportMaterial(prop, results)
            Select Case prop.supportType
                Case SUPPORT_TYPE.END_ANCHORED
                    Plax.CreatePrinotecEndAnchor(support.PointStart, support.PointEnd.X - support.PointStart.X, support.PointEnd.Y - support.PointStart.Y, material)
                Case SUPPORT_TYPE.GEOTEXTILE
                    Plax.CreatePrinotecGeoGrid(prop.supportName, results, support.PointStart, support.PointEnd, material)
                Case SUPPORT_TYPE.SOIL_NAIL
                    Plax.CreatePrinotecNodeToNodeAnchor(prop.supportName, results, support.PointStart, support.PointEnd, material)
                Case Else
                    results.Add(Plax.WarningString.ToUpper() + ": " + Plax.ConversionNotCopied + " - " + prop.supportName)
            End Select
        Next

        Plax.SetupForAnalysis()
        If Not Plax.Calculate() Then results.Add(Plax.ErrorString.ToUpper() + ": " + My.Resources.ModelImporterStrings.CalculationRefused)
        If Not Plax.SaveProject(Path.GetDirectoryName(Path.GetFullPath(fileName)) & Path.DirectorySeparatorChar, Path.GetFileNameWithoutExtension(fileName)) Then
            results.Add("FAIL")
        End If
        Return results
    End Function

    ''' <summary>
    ''' PRINOTEC project into an LE model: attaches to the open 2D project, makes a new 2D EvneRa
    ''' model and reads units, materials, regions (then their materials), water table, loads and
    ''' supports into it, and writes it to fileName. An empty projectName saves a standalone file.
    ''' Returns the messages of the run.
    ''' </summary>
    Function ImportFromPrinotec(fileName As String, projectName As String) As List(Of String)
        Dim results As New List(Of String)
        Dim msg = Plax.SessionNew()
        If msg <> "OK" Then
            results.Add(msg)
            Return results
        End If
        If Not Plax.CheckPrinotecModelTypeSupported() Then
            results.Add("FAIL: only plane strain models are supported by the importer at this time.")
            Return results
        End If

        Dim model As LanroRenModel = Nothing
        CreateNew2DEvneRaModel(model, Constant.SLOPE_DIRECTION.Left_To_Right, GeneralDEF.UNIT_TYPE.METRIC, fileName, projectName, projectName <> "")
        Dim ds = model.svFEModelDataSource
        Dim numRegions As Integer = 0
        Plax.SetRenleLorUnitType(ds)
        results.AddRange(Plax.CreateRenleLorMaterials(ds))
        results.AddRange(Plax.CreateRenleLorRegions(ds, numRegions))
        results.AddRange(Plax.AssignMaterialsToRegions(ds))
        results.AddRange(Plax.CreateRenleLorWaterTable(model))
        results.AddRange(Plax.CreateRenleLorSlopePointLoads(ds))
        results.AddRange(Plax.CreateRenleLorSlopeDistributedLoads(ds))
        ' Supports find their regions among the region entities the rebuild makes.
        Recalculate(model)
        results.AddRange(Plax.CreateRenleLorSupports(model))

        Generate2DModel(model, fileName)
        Return results
    End Function

    ''' <summary>
    ''' The first nVertex points; null vertices are skipped.
    ''' </summary>
    Private Function ToPolygon2d(polyline As OneRegionPolygon) As Polygon2d
        Dim polygon As New Polygon2d
        For j = 0 To polyline.nVertex - 1
            If polyline.pVertex(j) IsNot Nothing Then polygon.Add(New Vector2d(polyline.pVertex(j).X, polyline.pVertex(j).Y))
        Next
        Return polygon
    End Function

End Module
