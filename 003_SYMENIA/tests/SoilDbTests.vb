Imports System.IO
Imports Xunit
Imports SYMENIA.RenleLor5
Imports SYMENIA.SVSFEModels.Materials

Public Class SoilDbTests

    Private Shared Function NewDatabase() As String
        Dim dbFile As String = Path.Combine(Path.GetTempPath(), "soils-" & Guid.NewGuid().ToString("N") & ".db3")
        DBController.DatabaseFile = dbFile
        Return dbFile
    End Function

    <Fact>
    Public Sub CreatesDatabaseStoresSearchesAndReadsBackSoilWithLabData()
        Dim dbFile As String = NewDatabase()
        Dim db As DBController = DBController.Instance
        Assert.True(File.Exists(dbFile))

        Dim project As New SV5OneProject With {.Project_GUID = Guid.NewGuid(), .Project_ID = "P-1", .Project_Name = "Dam"}
        Assert.True(db.DBModify(SQLprovider.insertNewProject(project, False)))

        Dim soil As New OneSoil(Guid.NewGuid()) With {.SoilID = "Clay'A", .PrjGUID = project.Project_GUID}
        soil.SoilData.ComtNet_Normal_Stress = New List(Of Double) From {10.0, 100.0, 1000.0}
        soil.SoilData.ComtVoid_Ratio = New List(Of Double) From {0.9, 0.8, 0.6}
        Assert.True(db.addSoilSample(soil))
        Assert.True(CompressionHelper.InsertCompressionLabDataIntoDB(soil))

        Dim found As DataTable = db.DBSelect(SQLprovider.SoilSampleByName("Clay"))
        Assert.Equal(1, found.Rows.Count)
        Assert.Equal(soil.SoilGUID, DBController.convertDBGUID(found.Rows(0)("Soil_GUID")))

        Dim readBack As New OneSoil(soil.SoilGUID)
        Assert.True(CompressionHelper.GetCompressionLabDataFromDB(readBack))
        Assert.Equal(soil.SoilData.ComtVoid_Ratio, readBack.SoilData.ComtVoid_Ratio)
        Assert.Equal(soil.SoilData.ComtNet_Normal_Stress, readBack.SoilData.ComtNet_Normal_Stress)
    End Sub

    <Fact>
    Public Sub MissingValuesReadBackEmptyAndReplacingLabDataDropsOldPoints()
        NewDatabase()
        Dim soil As New OneSoil(Guid.NewGuid()) With {.SoilID = "Silt"}
        soil.SoilData.ComtNet_Normal_Stress = New List(Of Double) From {10.0, 20.0}
        soil.SoilData.ComtVoid_Ratio = New List(Of Double) From {0.7, Double.MinValue}
        Assert.True(CompressionHelper.InsertCompressionLabDataIntoDB(soil))
        Dim readBack As New OneSoil(soil.SoilGUID)
        Assert.True(CompressionHelper.GetCompressionLabDataFromDB(readBack))
        Assert.Equal({0.7, Double.MinValue}, readBack.SoilData.ComtVoid_Ratio)

        soil.SoilData.ComtNet_Normal_Stress = New List(Of Double) From {50.0}
        soil.SoilData.ComtVoid_Ratio = New List(Of Double) From {0.5}
        Assert.True(CompressionHelper.InsertCompressionLabDataIntoDB(soil))
        Assert.True(CompressionHelper.GetCompressionLabDataFromDB(readBack))
        Assert.Equal({0.5}, readBack.SoilData.ComtVoid_Ratio)
    End Sub

    <Fact>
    Public Sub SoilSummaryReportsTheLaboratoryKsatAndTheLabPointCounts()
        NewDatabase()
        Dim db As DBController = DBController.Instance
        Dim soil As New OneSoil(Guid.NewGuid()) With {.SoilID = "Till"}
        soil.SoilSettings_SVFlux.ksatUser = 0.0000025
        Assert.True(db.addSoilSample(soil))
        ' as the program saves a soil: both permeability rows, then the SWCC and ksat lab points
        Assert.True(db.DBModify(SQLprovider.InsertSaturatedPermeability(soil, False)))
        Assert.True(db.DBModify(SQLprovider.UpdatedSaturatedKsat(soil, False)))
        Assert.True(db.DBModify(SQLprovider.InsertUnSaturatedKsat(soil, False)))
        For Each p In {(1.0, 0.4), (10.0, 0.35), (100.0, 0.2)}
            Assert.True(db.DBModify(SQLprovider.insertSWCCLabDataVWC(soil.SoilGUID, soil.SoilID, p.Item1, p.Item2, False)))
        Next
        For Each p In {(1.0, 0.0000025), (100.0, 0.0000001)}
            Assert.True(db.DBModify(SQLprovider.insertPermLabData(soil.SoilGUID, soil.SoilID, p.Item1, p.Item2, False)))
        Next

        Dim summary As New SoilInterested(soil.SoilGUID, soil.SoilID, "USDA")

        Assert.Equal({0.0000025, 3, 2}, {summary.ksat, summary.SWCCPoint, summary.ksatPoint})
        Assert.True(summary.k)
    End Sub

End Class
