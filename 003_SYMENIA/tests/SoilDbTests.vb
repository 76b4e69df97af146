Imports System.IO
Imports Xunit
Imports SYMENIA.RenleLor5
Imports SYMENIA.SVSFEModels.Materials

''' <summary>
''' Checks that soil records and their lab data survive a write to a new database and a read back.
''' Each test first calls NewDatabase, which points the shared DBController at a new temporary file.
''' It then writes rows through SQLprovider statements or the helper classes and reads them into a
''' fresh object to compare. The first test shows that DatabaseFile has to be set before
''' DBController.Instance is read, because the file is expected to exist as soon as the instance is
''' fetched. The loader tests build the same dictionary of prefixed column names ("sw.", "ts.",
''' "g.") that LoadOneMaterialGeneralInfoFromCloud receives from the soil query, so the column
''' mapping is checked without running that query.
''' </summary>
Public Class SoilDbTests

    ''' <summary>
    ''' A GUID in "N" form (32 hex digits, no dashes) gives each test its own file, so tests never
    ''' see each other's rows. Setting the shared DatabaseFile is the side effect every test depends
    ''' on, and the path is returned for the test that checks the file itself.
    ''' </summary>
    Private Shared Function NewDatabase() As String
        Dim dbFile As String = Path.Combine(Path.GetTempPath(), "soils-" & Guid.NewGuid().ToString("N") & ".db3")
        DBController.DatabaseFile = dbFile
        Return dbFile
    End Function

    <Fact>
    Public Sub CreatesDatabaseStoresSearchesAndReadsBackSoilWithLabData()
        Dim dbFile As String = NewDatabase()
        ' The assertion below expects the file to exist once the instance is fetched, which only
        ' holds because NewDatabase has already set DatabaseFile.
        Dim db As DBController = DBController.Instance
        Assert.True(File.Exists(dbFile))

        Dim project As New SV5OneProject With {.Project_GUID = Guid.NewGuid(), .Project_ID = "P-1", .Project_Name = "Dam"}
        ' The soil below carries this project's GUID, so the project row is written first.
        Assert.True(db.DBModify(SQLprovider.insertNewProject(project, False)))

        ' The apostrophe checks that a quote inside the text is stored intact. The search by
        ' "Clay" below still has to find "Clay'A", so SoilSampleByName is expected to match part
        ' of the name.
        Dim soil As New OneSoil(Guid.NewGuid()) With {.SoilID = "Clay'A", .PrjGUID = project.Project_GUID}
        ' The two lists pair up by index: the stress at index i goes with the void ratio at index
        ' i, giving three points.
        soil.SoilData.ComtNet_Normal_Stress = New List(Of Double) From {10.0, 100.0, 1000.0}
        soil.SoilData.ComtVoid_Ratio = New List(Of Double) From {0.9, 0.8, 0.6}
        Assert.True(db.addSoilSample(soil))
        Assert.True(CompressionHelper.InsertCompressionLabDataIntoDB(soil))

        Dim found As DataTable = db.DBSelect(SQLprovider.SoilSampleByName("Clay"))
        Assert.Equal(1, found.Rows.Count)
        ' convertDBGUID turns the stored column value back into a Guid so it can be compared with
        ' the GUID the soil was created with.
        Assert.Equal(soil.SoilGUID, DBController.convertDBGUID(found.Rows(0)("Soil_GUID")))

        ' A new OneSoil that holds only the GUID proves the points come from the database and not
        ' from the object in memory.
        Dim readBack As New OneSoil(soil.SoilGUID)
        Assert.True(CompressionHelper.GetCompressionLabDataFromDB(readBack))
        Assert.Equal(soil.SoilData.ComtVoid_Ratio, readBack.SoilData.ComtVoid_Ratio)
        Assert.Equal(soil.SoilData.ComtNet_Normal_Stress, readBack.SoilData.ComtNet_Normal_Stress)
    End Sub

    <Fact>
    Public Sub MissingValuesReadBackEmptyAndReplacingLabDataDropsOldPoints()
        NewDatabase()
        ' No project or soil-sample row is written here, so the lab points are expected to insert
        ' and read back by the GUID alone.
        Dim soil As New OneSoil(Guid.NewGuid()) With {.SoilID = "Silt"}
        soil.SoilData.ComtNet_Normal_Stress = New List(Of Double) From {10.0, 20.0}
        ' Double.MinValue marks a missing reading and is expected to come back unchanged, not
        ' dropped or converted.
        soil.SoilData.ComtVoid_Ratio = New List(Of Double) From {0.7, Double.MinValue}
        Assert.True(CompressionHelper.InsertCompressionLabDataIntoDB(soil))
        Dim readBack As New OneSoil(soil.SoilGUID)
        Assert.True(CompressionHelper.GetCompressionLabDataFromDB(readBack))
        Assert.Equal({0.7, Double.MinValue}, readBack.SoilData.ComtVoid_Ratio)

        ' A second insert with a single point must replace the earlier two points, because the
        ' read below expects exactly {0.5}.
        soil.SoilData.ComtNet_Normal_Stress = New List(Of Double) From {50.0}
        soil.SoilData.ComtVoid_Ratio = New List(Of Double) From {0.5}
        Assert.True(CompressionHelper.InsertCompressionLabDataIntoDB(soil))
        ' readBack is reused, so its list must be replaced by the reload and not extended.
        Assert.True(CompressionHelper.GetCompressionLabDataFromDB(readBack))
        Assert.Equal({0.5}, readBack.SoilData.ComtVoid_Ratio)
    End Sub

    <Fact>
    Public Sub SoilSummaryReportsTheLaboratoryKsatAndTheLabPointCounts()
        NewDatabase()
        Dim db As DBController = DBController.Instance
        Dim soil As New OneSoil(Guid.NewGuid()) With {.SoilID = "Till"}
        ' 2.5e-6 is the value the summary is expected to report as the laboratory ksat.
        soil.SoilSettings_SVFlux.ksatUser = 0.0000025
        Assert.True(db.addSoilSample(soil))
        ' as the program saves a soil: both permeability rows, then the SWCC and ksat lab points
        Assert.True(db.DBModify(SQLprovider.InsertSaturatedPermeability(soil, False)))
        Assert.True(db.DBModify(SQLprovider.UpdatedSaturatedKsat(soil, False)))
        Assert.True(db.DBModify(SQLprovider.InsertUnSaturatedKsat(soil, False)))
        ' Three SWCC points (suction, volumetric water content) and, below, two permeability
        ' points. These are the counts 3 and 2 the summary must report.
        For Each p In {(1.0, 0.4), (10.0, 0.35), (100.0, 0.2)}
            Assert.True(db.DBModify(SQLprovider.insertSWCCLabDataVWC(soil.SoilGUID, soil.SoilID, p.Item1, p.Item2, False)))
        Next
        For Each p In {(1.0, 0.0000025), (100.0, 0.0000001)}
            Assert.True(db.DBModify(SQLprovider.insertPermLabData(soil.SoilGUID, soil.SoilID, p.Item1, p.Item2, False)))
        Next

        ' SoilInterested builds its figures from the database as it is constructed, using the
        ' soil's GUID and ID.
        Dim summary As New SoilInterested(soil.SoilGUID, soil.SoilID, "USDA")

        Assert.Equal({0.0000025, 3, 2}, {summary.ksat, summary.SWCCPoint, summary.ksatPoint})
        Assert.True(summary.k)
    End Sub

    <Fact>
    Public Sub SavedSwccFitsAndEstimatesLoadBackIntoTheirOwnColumns()
        NewDatabase()
        Dim soil As New OneSoil(Guid.NewGuid()) With {.SoilID = "Sand"}
        ' The soil row is written before its SWCC row.
        Assert.True(DBController.Instance.addSoilSample(soil))
        ' Fit values and estimation values sit on separate objects, so each is checked after
        ' loading to confirm it reaches its own column.
        soil.SeepSoilFB.afb = 1.5 : soil.SeepSoilFB.jfb = 7.25
        soil.SeepSWCCEstimationT.Tyler_AEV = 12.5 : soil.SeepSWCCEstimationT.Tyler_Max_Slope = 0.3
        Assert.True(SVSFEModels.GeneralCode.InsertMaterialSWCCIntoDB(soil))
        ' The saved row (the only one) as the soil query gives it to the loader: "sw.Column" → value.
        Dim load As Func(Of OneSoil) =
            Function()
                ' The test relies on this fresh database holding exactly one SV5_SWCC row, so
                ' Rows(0) is the one just saved.
                Dim t As DataTable = DBController.Instance.DBSelect("SELECT * FROM SV5_SWCC")
                Dim row As New Dictionary(Of String, String) From {{"s.Saturated", "0"}}
                For Each col As DataColumn In t.Columns
                    ' Each column is keyed "sw." plus its name, as the soil query aliases it. DB
                    ' nulls become Nothing. Other values are formatted with the invariant culture,
                    ' so 7.25 is passed as "7.25" and not "7,25" on a machine with a comma decimal
                    ' separator.
                    row("sw." & col.ColumnName) = If(IsDBNull(t.Rows(0)(col)), Nothing, Convert.ToString(t.Rows(0)(col), Globalization.CultureInfo.InvariantCulture))
                Next
                Dim back As New OneSoil(soil.SoilGUID)
                back.LoadOneMaterialGeneralInfoFromCloud(row)
                Return back
            End Function
        Dim loaded As OneSoil = load()
        ' The Tyler values are read through .Value because they load back as nullables.
        Assert.Equal((1.5, 7.25, 12.5, 0.3), (loaded.SeepSoilFB.afb, loaded.SeepSoilFB.jfb, loaded.SeepSWCCEstimationT.Tyler_AEV.Value, loaded.SeepSWCCEstimationT.Tyler_Max_Slope.Value))
        ' The whole-row update (the cloud save) writes jfb from jfb as well.
        soil.SeepSoilFB.jfb = 8.5
        ' UpdateSWCC rewrites the whole row, and reloading shows jfb moved from 7.25 to 8.5.
        Assert.True(DBController.Instance.DBModify(SQLprovider.UpdateSWCC(soil, False)))
        Assert.Equal(8.5, load().SeepSoilFB.jfb)
    End Sub

    <Fact>
    Public Sub LoadedTriaxialAndAASHTOSectionsTakeTheSoilIDAndTheAASHTOTotal()
        NewDatabase()
        Dim soil As New OneSoil(Guid.NewGuid()) With {.SoilID = "T-1"}
        ' A row of the soil query with the triaxial and grain-size sections: every column of their tables.
        Dim row As New Dictionary(Of String, String) From {{"s.Saturated", "0"}}
        For Each t In {("ts", "SV5_Shear_Triaxial"), ("g", "SV5_GrainsizeDistribution")}
            ' "LIMIT 0" returns no rows but the full column set, so every column of both tables
            ' gets a key with Nothing, like a joined row whose sections are empty.
            For Each col As DataColumn In DBController.Instance.DBSelect("SELECT * FROM " & t.Item2 & " LIMIT 0").Columns
                row(t.Item1 & "." & col.ColumnName) = Nothing
            Next
            row(t.Item1 & ".SoilGUID") = soil.SoilGUID.ToString()
        Next
        ' Only the dry density is given for the triaxial section; the Soil_ID checked below has to
        ' come from the soil itself.
        row("ts.Triaxial_Dry_Density") = "1650"
        ' The four AASHTO fractions add to 0.1 + 0.3 + 0.4 + 0.2 = 1.0. The total is compared to 9
        ' decimal places so floating-point rounding in the sum cannot fail it.
        For Each p In {("Clay", "0.1"), ("Silt", "0.3"), ("Sand", "0.4"), ("Coarse", "0.2")}
            row("g.AASHTO_Percent_" & p.Item1) = p.Item2
        Next
        soil.LoadOneMaterialGeneralInfoFromCloud(row)
        Assert.Equal("T-1", soil.aSlopeSoil.ShearTriaxial.Soil_ID)
        Assert.Equal(1650.0, soil.aSlopeSoil.ShearTriaxial.Triaxial_Dry_Density)
        Assert.Equal(1.0, soil.GrainsizeDistribution.AASHTOPercentTotal, 9)
    End Sub

    <Fact>
    Public Sub SavedTriaxialNotesKeepTheTextNaN()
        NewDatabase()
        ' aSlopeSoil is set explicitly because the triaxial section is saved from, and loaded
        ' into, that object.
        Dim soil As New OneSoil(Guid.NewGuid()) With {.SoilID = "Brine clay", .aSlopeSoil = New SVSFEModels.EvneRa.Common.Slope_Soil}
        soil.aSlopeSoil.ShearTriaxial = New SVSFEModels.EvneRa.Common.ShearTriaxial(soil.SoilGUID, soil.SoilID) With {.Triaxial_Lab_Notes = "Saturated with NaNO3 solution"}
        Assert.True(SVSFEModels.EvneRa.Common.ShearTriaxialHelper.SaveOneShearTriaxialInDB(soil, Nothing, False))
        ' Clearing the section before loading proves that the notes read next come from the
        ' database.
        soil.aSlopeSoil.ShearTriaxial = Nothing
        Assert.True(SVSFEModels.EvneRa.Common.ShearTriaxialHelper.LoadOneShearTriaxialFromDB(soil))
        ' Notes that contain "NaN" must come back as the same text and not be treated as a number.
        Assert.Equal("Saturated with NaNO3 solution", soil.aSlopeSoil.ShearTriaxial.Triaxial_Lab_Notes)
    End Sub

    <Fact>
    Public Sub CompressionNotesThatMentionNaNAreStoredAsWritten()
        NewDatabase()
        ' A Compression record is saved without any soil row, keyed by a new GUID and the ID
        ' "C-1".
        Dim compression As New Compression(Guid.NewGuid(), "C-1") With {.Compression_Lab_Notes = "NaN readings removed"}
        Assert.True(compression.SaveInDB("", False))
        ' A second object with the same GUID and ID reads the record back, so nothing is carried
        ' over in memory.
        Dim readBack As New Compression(compression.SoilGUID, "C-1")
        readBack.LoadFromDB()
        Assert.Equal("NaN readings removed", readBack.Compression_Lab_Notes)
    End Sub
End Class
