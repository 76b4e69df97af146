Imports SYMENIA.SYMENIAUtilities

Namespace RenleLor5
''' <summary>
''' Holds only Shared functions, so the class keeps no state of its own. Everything a run needs
''' travels in the SQLiteDBFunctions object that CreateSV5Tables builds from the file path and then
''' hands on to PatchExistingDatabase. The schema it produces has several parts: per-soil test
''' tables keyed by SoilGUID, measurement tables with many rows per soil, seeded reference tables,
''' project, borehole and station tables, and insert and delete triggers that copy which test tables
''' hold a soil into flag columns of SV5_SoilSampleInfo.
''' </summary>
Public Class SQLiteDDL

#Region "=============================================================Create Database Schema"

    ''' <summary>
    ''' Creates every missing SV5 table, view, seed row set and flag trigger in the file at
    ''' DBFilePath, then runs PatchExistingDatabase on the same connection. It reads the current
    ''' object names once, then walks a fixed list of blocks, and each block acts only when its name
    ''' is absent. A second call on a finished file therefore issues no CREATE, and only the patch
    ''' probes run. It returns True only when no block added an error and the patch also succeeded.
    ''' For example, a file that has every table except SV5_Thermal gets that table and its two
    ''' triggers, and then the patch runs.
    ''' </summary>
    Public Shared Function CreateSV5Tables(DBFilePath As String, ErrorMsg As List(Of String)) As Boolean
        ' This connection object is used for every statement below and then handed to
        ' PatchExistingDatabase, which closes it.
        Dim SQLite As New SQLiteDBFunctions(DBFilePath, GlobalSettings.SYMENIA_SOFTWARE.RENLELOR)
        If SQLite Is Nothing Then Return False
        Dim strSql As String = ""
        ' ErrorMsg is passed ByVal. If the caller passes Nothing, the new list is local and the
        ' caller gets only the Boolean result.
        If ErrorMsg Is Nothing Then ErrorMsg = New List(Of String)()
        ' Messages from an earlier call are removed, so the list only describes this run.
        ErrorMsg.Clear()
        ' Any exception from a query or a statement jumps to the Catch below. The blocks after the
        ' failing one are not attempted, so the file can be left with only part of the schema, and
        ' the caller sees False.
        Try
            ' Holds the names of objects already in the file. Every later block tests this list
            ' rather than the database, so it reflects the file as it stood before this call and
            ' is not updated as tables are created.
            Dim tblList As List(Of String) = New List(Of String)
            ' Views are included so the SV5_View_SoilInfo check below sees the view. Each row's
            ' first element is the object name.
            strSql = "SELECT name FROM sqlite_master WHERE type in ('table','view');"
            ' The result is walked directly with For Each. A Nothing result would therefore raise
            ' an exception, which the Catch turns into a False return while ErrorMsg stays empty.
            Dim result As List(Of String()) = SQLite.DBSelect(strSql)
            ' The WHERE clause of the query leaves out indexes and triggers, so the presence of a
            ' trigger is never checked here. The flag triggers are only built alongside a table
            ' that is created in this same call.
            For Each tbls As String() In result
                ' List.Contains compares names exactly, including case, while SQLite itself
                ' ignores case in table names. A table stored under different casing is therefore
                ' not found, and its CREATE then fails with an error entry.
                tblList.Add(tbls(0))
            Next
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Config") = False Then
                ' DB_Version is the primary key, so the table holds one row per version string.
                ' DB_Class is not set below and takes its default 'USER'.
                strSql = "CREATE TABLE [SV5_Config]( [DB_Version] VARCHAR(50) PRIMARY KEY, [DB_LastModified] DATETIME, [DB_Class] VARCHAR(50) NOT NULL DEFAULT 'USER', [DB_MEMO] TEXT ); "
                ' The seed insert is attempted only when the CREATE reported success. A failed
                ' CREATE adds one message and leaves the table absent, so the next call tries both
                ' the CREATE and the insert again.
                If (SQLite.DBModify(strSql, True)) Then
                    ' DB_LastModified takes the file's last write time as the file stood before
                    ' this insert, not the current time. REPLACE overwrites any row that already
                    ' has version '5.0.0'.
                    strSql = "REPLACE INTO [SV5_Config] ([DB_Version],[DB_LastModified]) VALUES ('5.0.0', '" & IO.File.GetLastWriteTime(DBFilePath).ToString("yyyy-MM-dd  HH:mm:ss") & "');"
                    ' A failed insert leaves an empty config table. This block runs only when the
                    ' table is missing, so later runs do not retry the insert.
                    If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Data Insert SV5_Config")
                Else
                    ' This single message is enough to make the function return False before
                    ' PatchExistingDatabase is reached, even if every other block succeeds.
                    ErrorMsg.Add("Error:  Table SV5_Config")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Projects") = False Then
                ' Project_GUID is the join key used by SV5_View_SoilInfo. Project_Folder is not
                ' declared here; PatchExistingDatabase adds it for old and new files alike.
                strSql = "CREATE TABLE [SV5_Projects] ( " _
                        & " [Project_GUID] GUID PRIMARY KEY,  " _
                        & " [Project_ID] VARCHAR(50),  " _
                        & " [Project_Name] VARCHAR(200),  " _
                        & " [Project_Lead] VARCHAR(50),  " _
                        & " [Project_Level] VARCHAR(20) NOT NULL DEFAULT F,  " _
                        & " [Start_Date] DATETIME,  " _
                        & " [Description] TEXT,  " _
                        & " [Notes] TEXT,  " _
                        & " [CompanyName] VARCHAR(50),  " _
                        & " [Address] VARCHAR(200),  " _
                        & " [City] VARCHAR(50),  " _
                        & " [Province] VARCHAR(50),  " _
                        & " [Country] VARCHAR(50), " _
                        & " [Project_Authorized]  VARCHAR(50) NOT NULL DEFAULT STANDARD  " _
                        & " );"
                ' SV5_View_SoilInfo joins on the Project_GUID here.
                ' SV5_SoilSampleInfo.Project_GUID is NOT NULL but carries no declared foreign key,
                ' so SQLite does not check that a sample's project exists; such a sample simply
                ' drops out of the view.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_Projects")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_SoilSampleInfo") = False Then
                ' One row per sample, keyed by Soil_GUID. The BOOLEAN flag columns are written by
                ' the triggers on the test tables, which set -1 on insert and 0 on delete,
                ' matching Soil_GUID against each table's SoilGUID. Distribution and MaterialHASH
                ' are added later by PatchExistingDatabase.
                strSql = "CREATE TABLE [SV5_SoilSampleInfo] (" & vbCrLf _
                & "  [Soil_GUID] GUID PRIMARY KEY, " & vbCrLf _
                & "  [Project_GUID] GUID NOT NULL, " & vbCrLf _
                & "  [Soil_Borehole_ID] VARCHAR(10), " & vbCrLf _
                & "  [Station_GUID] GUID," & vbCrLf _
                & "  [SoilID] CHAR(50) NOT NULL, " & vbCrLf _
                & "  [SoilName] CHAR(100) NOT NULL, " & vbCrLf _
                & "  [SampleDate] DATETIME NOT NULL DEFAULT ('1900-01-01'), " & vbCrLf _
                & "  [DepthSampled_m] CHAR(50), " & vbCrLf _
                & "  [Saturated] INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                & "  [Compacted] CHAR(20), " & vbCrLf _
                & "  [Disturbed] CHAR(20), " & vbCrLf _
                & "  [Remoulded] CHAR(20), " & vbCrLf _
                & "  [OtherStates] TEXT, " & vbCrLf _
                & "  [TextureStandard] CHAR(10) NOT NULL DEFAULT USDA, " & vbCrLf _
                & "  [Soil_Unit] CHAR(20) DEFAULT Metric, " & vbCrLf _
                & "  [Modules] VARCHAR(200), " & vbCrLf _
                & "  [GISLocation] BOOLEAN NOT NULL DEFAULT 0, " & vbCrLf _
                & "  [Grainsize] BOOLEAN NOT NULL DEFAULT 0, " & vbCrLf _
                & "  [VolumeMass] BOOLEAN NOT NULL DEFAULT 0, " & vbCrLf _
                & "  [Classification] BOOLEAN NOT NULL DEFAULT 0, " & vbCrLf _
                & "  [SWCC] [BOOLEAN ] NOT NULL DEFAULT 0, " & vbCrLf _
                & "  [Permeability] BOOLEAN NOT NULL DEFAULT 0, " & vbCrLf _
                & "  [Compression_Oedometer] BOOLEAN NOT NULL DEFAULT 0," & vbCrLf _
                & "  [kVoid] BOOLEAN NOT NULL DEFAULT 0," & vbCrLf _
                & "  [Shrinkage] BOOLEAN NOT NULL DEFAULT 0," & vbCrLf _
                & "  [DirectShear] BOOLEAN NOT NULL DEFAULT 0," & vbCrLf _
                & "  [ShearTriaxial] BOOLEAN NOT NULL DEFAULT 0," & vbCrLf _
                & "  [Unfrozen] BOOLEAN NOT NULL DEFAULT 0," & vbCrLf _
                & "  [VolumetricSpecificHeat] BOOLEAN NOT NULL DEFAULT 0," & vbCrLf _
                & "  [ThermalConductivity] BOOLEAN NOT NULL DEFAULT 0," & vbCrLf _
                & "  [Compression_Traxial] BOOLEAN NOT NULL DEFAULT 0," & vbCrLf _
                & "  [Compaction] BOOLEAN NOT NULL DEFAULT 0," & vbCrLf _
                & "  [Diffusion] BOOLEAN NOT NULL DEFAULT 0," & vbCrLf _
                & "  [Adsorption] BOOLEAN NOT NULL DEFAULT 0," & vbCrLf _
                & "  [StationID] CHAR(50), " & vbCrLf _
                & "  [StationName] CHAR(100), " & vbCrLf _
                & "  [Soil_Memo] TEXT, " & vbCrLf _
                & "   [Author] VARCHAR(150)," & vbCrLf _
                & "   [Paper_Name] VARCHAR(150)," & vbCrLf _
                & "   [Year_Published] SMALLINT," & vbCrLf _
                & "   [Publisher] VARCHAR(100)," & vbCrLf _
                & "   [Journal_Name] VARCHAR(150)," & vbCrLf _
                & "   [Volume] VARCHAR(30)," & vbCrLf _
                & "   [Page_Numbers] VARCHAR(30)," & vbCrLf _
                & "   [Figure_Title] VARCHAR(150),  " & vbCrLf _
                & "  [Soil_EditDate] DATETIME, " & vbCrLf _
                & "  [Soil_Version] VARCHAR(8) DEFAULT (5.0), " & vbCrLf _
                & "  [Soil_Status] TEXT DEFAULT ENABLE " & vbCrLf _
                & "  );"
                ' If this table fails to create, the test tables below are still created. Their
                ' triggers only fire on later inserts, so creating them now does not depend on
                ' this table existing.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_SoilSampleInfo")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Boreholes") = False Then
                ' Boreholes are keyed by a text Borehole_ID, not a GUID, and tied to a project
                ' only through the text Borehole_Project_ID; SQLite enforces no link between them.
                ' SQLite does not enforce the lengths in CHAR and VARCHAR declarations anywhere in
                ' this schema, so longer values are stored whole.
                strSql = "CREATE TABLE [SV5_Boreholes] " _
                        & "([Borehole_ID] VARCHAR(50) PRIMARY KEY," _
                        & "[Borehole_Project_ID] VARCHAR(50) NOT NULL," _
                        & "[Start_Date] TIMESTAMP," _
                        & "[End_Date] TIMESTAMP," _
                        & "[Drill] VARCHAR(50)," _
                        & "[Drilling_Method] VARCHAR(100)," _
                        & "[Logged_by] VARCHAR(100)," _
                        & "[Borehole_Notes] TEXT," _
                        & "[Drilling_Sub] VARCHAR(50)," _
                        & "[Phase] VARCHAR(10)," _
                        & "[Engineering_Sub] VARCHAR(50)," _
                        & "[Engineer_Geologist] VARCHAR(50)," _
                        & "[X_Coordinate] REAL," _
                        & "[Y_Coordinate] REAL," _
                        & "[Total_Depth] REAL," _
                        & "[Surface_Elevation] REAL," _
                        & "[Latitude] REAL," _
                        & "[Longitude] REAL," _
                        & "[Northing] REAL," _
                        & "[Easting] REAL," _
                        & "[Unconfined_Water_Level] REAL," _
                        & "[Confined_Water_Level] REAL," _
                        & "[Custom_1] VARCHAR(255)," _
                        & "[Custom_2] VARCHAR(255)," _
                        & "[Custom_3] VARCHAR(255)," _
                        & "[Testpit] BOOL NOT NULL DEFAULT FALSE);"
                ' No trigger, seed or declared reference depends on this table, so a failure here
                ' only adds its own message. Soil_Borehole_ID in SV5_SoilSampleInfo is plain text
                ' with no declared link to Borehole_ID.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_Boreholes")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Stations") = False Then
                ' This definition is repeated in PatchExistingDatabase, which drops and recreates
                ' the table when SV5_SampleLocations is found. Both copies must change together.
                strSql = "CREATE TABLE [SV5_Stations](  " _
                & " [Station_GUID] GUID PRIMARY KEY, " _
                & " [Station_Id] VARCHAR(200),  " _
                & " [Station_X] DOUBLE, " _
                & " [Station_Y] DOUBLE, " _
                & " [Station_Elevation] DOUBLE, " _
                & " [Station_TOC] DOUBLE, " _
                & " [Station_Total_Depth] DOUBLE, " _
                & " [Station_Type] INTEGER NOT NULL DEFAULT 0, " _
                & " [Station_DepthToBedrock] DOUBLE, " _
                & " [Station_pda_guide] VARCHAR(200), " _
                & " [Station_user_stamp] DATETIME, " _
                & " [Station_photo] TEXT, " _
                & " [Station_purpose] VARCHAR(200), " _
                & " [Station_location_name] VARCHAR(200), " _
                & " [Station_location_description] VARCHAR(200), " _
                & " [Station_well_owner] VARCHAR(200), " _
                & " [Station_Address] VARCHAR(200), " _
                & " [Station_city] VARCHAR(200), " _
                & " [Station_Country] VARCHAR(100), " _
                & " [Station_province] VARCHAR(100), " _
                & " [Station_zip] VARCHAR(50), " _
                & " [Station_Installation_Date] DATETIME, " _
                & " [Station_status] VARCHAR(50) " _
                & " );"
                ' Station_GUID in SV5_SoilSampleInfo refers to this key by convention only.
                ' PatchExistingDatabase can drop this table and rebuild it empty, so afterwards
                ' sample rows may hold Station_GUID values that match no station.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_Stations")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_RecentSoils") = False Then
                ' One row per soil, since SoilGUID is the key. The CURRENT_TIMESTAMP default is
                ' UTC text in the form YYYY-MM-DD HH:MM:SS, not local time.
                strSql = "CREATE TABLE [SV5_RecentSoils]( " _
                        & " [SoilGUID] GUID PRIMARY KEY,  " _
                        & " [RecentOpenTime] TIMESTAMP DEFAULT CURRENT_TIMESTAMP, " _
                        & " [Memo] TEXT);"
                ' The CURRENT_TIMESTAMP default fills RecentOpenTime only on insert. An UPDATE of
                ' an existing soil's row keeps the old time unless the statement sets the column
                ' itself.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_RecentSoils")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Grainsize_Sieve_ASTM_Sizes") = False Then
                ' Reference table with no declared key; the inserts fix each row's ROWID, so it
                ' runs 1 to 37 in insert order.
                strSql = "CREATE TABLE [SV5_Grainsize_Sieve_ASTM_Sizes] (" _
                        & " [Sieve] TEXT, " _
                        & " [Diameter_mm] NUMERIC, " _
                        & " [Diameter_in] NUMERIC, " _
                        & " [Category] TEXT);"
                ' Seeding follows only a CREATE that succeeded in this call, so a table that
                ' already exists is never reseeded or checked for its 37 rows. In the seed,
                ' Category splits at 2 mm: every row above 2 mm is Coarse, every row below it is
                ' Fine, and the 2 mm row ('# 10') is 'Coarse/Fine'. For example, 2.36 mm is Coarse
                ' and 1.7 mm is Fine.
                If SQLite.DBModify(strSql, True) Then
                    ' ROWID values follow this insert order, not sieve size; for example, row 1 is
                    ' "# 5" and row 7 is "3". Code that needs size order must sort on Diameter_mm.
                    ' Diameter_in is Diameter_mm / 25.4; for example, 76.2 / 25.4 = 3 and 0.075 /
                    ' 25.4 = 0.00295. Some inch values are cut to two decimals, such as 0.42 mm
                    ' stored as 0.01.
                    strSql = "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 5', 4, 0.15, 'Coarse', 1);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 4', 4.75, 0.18, 'Coarse', 2);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 8', 2.36, 0.09, 'Coarse', 3);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 230', 0.06, 0.00248, 'Fine', 4);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 7', 2.8, 0.11, 'Coarse', 5);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 40', 0.42, 0.01, 'Fine', 6);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('3', 76.2, 3, 'Coarse', 7);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('3/4', 19.1, 0.75, 'Coarse', 8);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 6', 3.35, 0.13, 'Coarse', 9);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 80', 0.18, 0.00709, 'Fine', 10);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('1', 25.4, 1, 'Coarse', 11);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 35', 0.5, 0.01, 'Fine', 12);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 270', 0.05, 0.00209, 'Fine', 13);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 30', 0.6, 0.02, 'Fine', 14);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 400', 0.03, 0.0015, 'Fine', 15);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 20', 0.85, 0.03, 'Fine', 16);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 325', 0.04, 0.00177, 'Fine', 17);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 70', 0.21, 0.00835, 'Fine', 18);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 140', 0.1, 0.00417, 'Fine', 19);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 12', 1.7, 0.06, 'Fine', 20);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 50', 0.3, 0.01, 'Fine', 21);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 25', 0.71, 0.02, 'Fine', 22);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 170', 0.09, 0.00354, 'Fine', 23);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 100', 0.15, 0.00591, 'Fine', 24);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 16', 1.18, 0.04, 'Fine', 25);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 18', 1, 0.03, 'Fine', 26);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 14', 1.4, 0.05, 'Fine', 27);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('1 1/2', 38.1, 1.5, 'Coarse', 28);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('1/2', 12.7, 0.5, 'Coarse', 29);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('4', 101.6, 4, 'Coarse', 30);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 10', 2, 0.07, 'Coarse/Fine', 31);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 60', 0.25, 0.00984, 'Fine', 32);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 45', 0.35, 0.01, 'Fine', 33);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 120', 0.12, 0.00492, 'Fine', 34);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('3/8', 9.5, 0.37, 'Coarse', 35);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('2', 50.8, 2, 'Coarse', 36);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_Sieve_ASTM_Sizes] ([Sieve],[Diameter_mm],[Diameter_in],[Category],[ROWID]) VALUES ('# 200', 0.075, 0.00295, 'Fine', 37);"
                    ' If the reference rows fail to load, the empty or partly filled table stays.
                    ' Later runs see the table name in tblList and never try the seed again.
                    If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Data Insert SV5_Grainsize_Sieve_ASTM_Sizes")
                Else
                    ' Here the CREATE itself failed, so the seed was never tried. The table is
                    ' still absent, and the next call retries both the CREATE and the 37 inserts.
                    ErrorMsg.Add("Error:  Table SV5_Grainsize_Sieve_ASTM_Sizes")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Grainsize_USDA_USCS") = False Then
                ' Reference table of size-class bounds for both standards, told apart by the
                ' Standard column.
                strSql = "CREATE TABLE [SV5_Grainsize_USDA_USCS] ( " _
                        & " [Range] TEXT,  " _
                        & " [Diameter_mm] NUMERIC,  " _
                        & " [Category] TEXT,  " _
                        & " [Standard] TEXT);"
                ' The eight seed rows follow only a fresh CREATE. From their bounds, USDA
                ' separates coarse from sand at 2 mm, sand from silt at 0.05 mm and silt from clay
                ' at 0.002 mm, while USCS uses 4.75 mm, 0.075 mm and 0.005 mm. The same particle
                ' can therefore fall in different classes: a 3 mm grain is USDA-Coarse but
                ' USCS-Sand.
                If SQLite.DBModify(strSql, True) Then
                    ' Diameter_mm holds the lower end of each Range; for example, "0.075 ~ 4.75
                    ' mm" stores 0.075. The clay rows store the text '1.0e-05'. NUMERIC affinity
                    ' turns text that looks like a number into a number, so it is stored as the
                    ' real value 0.00001 and compares numerically with the other rows. USDA rows
                    ' use ROWID 1 to 4 and USCS rows 5 to 8, so USCS runs from fine to coarse
                    ' while USDA runs from coarse to fine.
                    strSql = "INSERT INTO [SV5_Grainsize_USDA_USCS] ([Range], [Diameter_mm], [Category], [Standard], [ROWID]) VALUES ('> 2 mm', 2, 'USDA-Coarse', 'USDA', 1);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_USDA_USCS] ([Range], [Diameter_mm], [Category], [Standard], [ROWID]) VALUES ('0.05 ~ 2.0 mm', 0.05, 'USDA-Sand', 'USDA', 2);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_USDA_USCS] ([Range], [Diameter_mm], [Category], [Standard], [ROWID]) VALUES ('0.002 ~ 0.05 mm', 0.002, 'USDA-Silt', 'USDA', 3);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_USDA_USCS] ([Range], [Diameter_mm], [Category], [Standard], [ROWID]) VALUES ('< 0.002 mm', '1.0e-05', 'USDA-Clay', 'USDA', 4);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_USDA_USCS] ([Range], [Diameter_mm], [Category], [Standard], [ROWID]) VALUES ('< 0.005 mm', '1.0e-05', 'USCS-Clay', 'USCS', 5);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_USDA_USCS] ([Range], [Diameter_mm], [Category], [Standard], [ROWID]) VALUES ('0.005 ~ 0.075 mm', 0.005, 'USCS-Silt', 'USCS', 6);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_USDA_USCS] ([Range], [Diameter_mm], [Category], [Standard], [ROWID]) VALUES ('0.075 ~ 4.75 mm', 0.075, 'USCS-Sand', 'USCS', 7);" & vbCrLf _
                            & "INSERT INTO [SV5_Grainsize_USDA_USCS] ([Range], [Diameter_mm], [Category], [Standard], [ROWID]) VALUES ('> 4.75 mm', 4.75, 'USCS-Coarse', 'USCS', 8);"
                    ' As with the other seeded tables, a failed insert is not retried on later
                    ' runs because the table already exists.
                    If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Data Insert SV5_Grainsize_USDA_USCS")
                Else
                    ' Reached when the CREATE failed. Nothing was inserted, and because the table
                    ' is still missing, the next call attempts the CREATE and all eight rows
                    ' again.
                    ErrorMsg.Add("Error:  Table SV5_Grainsize_USDA_USCS")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_GrainsizeData") = False Then
                ' Measurement rows: SoilGUID is not a key here, so a soil can have any number of
                ' sieve rows. Deleting them does not touch any flag; only
                ' SV5_GrainsizeDistribution has triggers.
                strSql = "CREATE TABLE [SV5_GrainsizeData] ( " _
                        & "[SoilGUID] GUID NOT NULL, " _
                        & "[Soil_Id] CHAR(50),  " _
                        & "[Sieve_No] TEXT,  " _
                        & "[Particle_Diameter] DOUBLE,  " _
                        & "[Percent_Passing] DOUBLE,  " _
                        & "[Weight_Retained] DOUBLE,  " _
                        & "[Cumulative_Weight] DOUBLE,  " _
                        & "[DataType] TEXT);"
                ' No index is declared on SoilGUID, so reading one soil's sieve rows scans the
                ' whole table. A failure adds one message, and no trigger or seed is attached to
                ' this table.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_GrainsizeData")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_GrainsizeDistribution") = False Then
                ' One summary row per soil, keyed by SoilGUID. Its insert and delete triggers keep
                ' the Grainsize flag in step. The AASHTO_Percent_* columns are not declared here;
                ' PatchExistingDatabase adds them.
                strSql = "CREATE TABLE [SV5_GrainsizeDistribution] ( " _
                        & "[SoilGUID] GUID PRIMARY KEY,  " _
                        & "[Soil_Id] CHAR(50),  " _
                        & "[Test_Date] DATETIME,  " _
                        & "[Test_Standard] TEXT,  " _
                        & "[Test_Method] TEXT,  " _
                        & "[Lab_Name] TEXT,  " _
                        & "[Lab_Location] TEXT,  " _
                        & "[Lab_Notes] Text,  " _
                        & "[DataType] CHAR(20),  " _
                        & "[ClassificationSystem] CHAR(20),  " _
                        & "[TotalWeight] REAL,  " _
                        & "[Unimodal_Fit] BOOLEAN,  " _
                        & "[agr] DOUBLE,  " _
                        & "[ngr] DOUBLE,  " _
                        & "[mgr] DOUBLE,  " _
                        & "[hrgr] DOUBLE,  " _
                        & "[Unimodal_Error] DOUBLE,  " _
                        & "[Smallest_Particle_Size] DOUBLE,  " _
                        & "[Bimodal_Fit] BOOLEAN,  " _
                        & "[abi] DOUBLE,  " _
                        & "[nbi] DOUBLE,  " _
                        & "[mbi] DOUBLE,  " _
                        & "[jbi] DOUBLE,  " _
                        & "[kbi] DOUBLE,  " _
                        & "[lbi] DOUBLE,  " _
                        & "[Bimodal_Split] DOUBLE,  " _
                        & "[hrbi] DOUBLE,  " _
                        & "[Bimodal_Error] DOUBLE,  " _
                        & "[USDA_Percent_Clay] DOUBLE,  " _
                        & "[USDA_Percent_Silt] DOUBLE,  " _
                        & "[USDA_Percent_Sand] DOUBLE,  " _
                        & "[USDA_Percent_Coarse] DOUBLE,  " _
                        & "[USCS_Percent_Clay] DOUBLE,  " _
                        & "[USCS_Percent_Silt] DOUBLE,  " _
                        & "[USCS_Percent_Sand] DOUBLE,  " _
                        & "[USCS_Percent_Coarse] DOUBLE,  " _
                        & "[Percent_Organic] DOUBLE,  " _
                        & "[D5] DOUBLE,  " _
                        & "[D10] DOUBLE,  " _
                        & "[D16] DOUBLE,  " _
                        & "[D20] DOUBLE,  " _
                        & "[D25] DOUBLE,  " _
                        & "[D30] DOUBLE,  " _
                        & "[D50] DOUBLE,  " _
                        & "[D60] DOUBLE,  " _
                        & "[D75] DOUBLE,  " _
                        & "[D84] DOUBLE,  " _
                        & "[D95] DOUBLE,  " _
                        & "[Modes] DOUBLE,  " _
                        & "[Median] DOUBLE,  " _
                        & "[Graphic_Mean] DOUBLE,  " _
                        & "[Phi_Quartile_Skewness] DOUBLE,  " _
                        & "[Graphic_Skewness] DOUBLE,  " _
                        & "[Inclusive_Graphic_Skewness] DOUBLE,  " _
                        & "[Kurtosis] DOUBLE,  " _
                        & "[Graphic_Standard_Deviation] DOUBLE,  " _
                        & "[Inclusive_Graphic_Standard_Deviation] DOUBLE,  " _
                        & "[Cc] DOUBLE,  " _
                        & "[Cu] DOUBLE,  " _
                        & "[Effective_Grain_Diameter] DOUBLE,  " _
                        & "[Sorting_Index] DOUBLE,  " _
                        & "[Grainsize_Stats] TEXT,  " _
                        & "[Standard_Used] INTEGER);"
                ' The two flag triggers are attempted only when this CREATE succeeded. If the
                ' CREATE fails, the table and both triggers are absent, and the next call builds
                ' all three together. This differs from a trigger that fails after a good CREATE,
                ' which is never retried.
                If SQLite.DBModify(strSql, True) Then
                    ' -1 is what VB's True converts to as an integer. Code reading these flag
                    ' columns should test for nonzero rather than for 1. The update matches on
                    ' Soil_GUID equal to the new SoilGUID; if no sample row has that value,
                    ' nothing is flagged and the insert still succeeds.
                    strSql = "CREATE TRIGGER [INST_GRAINSIZE_FLAG]" & vbCrLf _
                    & "AFTER INSERT" & vbCrLf _
                    & "ON [SV5_GrainsizeDistribution]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET Grainsize = -1 WHERE Soil_GUID = new.SoilGUID;" & vbCrLf _
                    & "END"
                    ' Trigger statements are only reached when the table was created in this same
                    ' call. If a trigger fails here, the table still exists, so the next run skips
                    ' this whole branch and never creates the trigger again. The error still
                    ' counts toward ErrorMsg, which makes the function return False and skips the
                    ' patch step.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_GRAINSIZE_FLAG")
                    ' Only inserts and deletes are watched. An UPDATE that moves a row to a
                    ' different SoilGUID fires neither trigger, so the old sample keeps Grainsize
                    ' = -1 and the new one keeps 0. The same holds for every flag trigger in this
                    ' method.
                    strSql = "CREATE TRIGGER [DEL_GRAINSIZE_FLAG]" & vbCrLf _
                    & "AFTER DELETE" & vbCrLf _
                    & "ON [SV5_GrainsizeDistribution]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET Grainsize = 0 WHERE Soil_GUID = old.SoilGUID;" & vbCrLf _
                    & "END"
                    ' Deleting the summary row clears the flag even if SV5_GrainsizeData still
                    ' holds rows for that soil.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_GRAINSIZE_FLAG")
                Else
                    ' The CREATE failed, so neither trigger was attempted. Until this table and
                    ' its triggers exist, no trigger from this file writes the Grainsize column of
                    ' any sample.
                    ErrorMsg.Add("Error:  Table SV5_GrainsizeDistribution")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_VolumeMass") = False Then
                ' One row per soil. Each locked* column pairs with the value column of the same
                ' name, and lockedVWC pairs with VolumetricWaterContent.
                strSql = "CREATE TABLE [SV5_VolumeMass] ( " _
                        & " [SoilGUID] GUID PRIMARY KEY,  " _
                        & " [Soil_Id] CHAR(50),  " _
                        & " [SpecificGravity] DOUBLE,  " _
                        & " [WaterContent] DOUBLE,  " _
                        & " [Porosity] DOUBLE,  " _
                        & " [VoidRatio] DOUBLE,  " _
                        & " [DryDensity] DOUBLE,  " _
                        & " [TotalDensity] DOUBLE,  " _
                        & " [TotalUnitWeight] DOUBLE,  " _
                        & " [Saturation] DOUBLE,  " _
                        & " [VolumetricWaterContent] DOUBLE,  " _
                        & " [lockedSpecificGravity] BOOLEAN,  " _
                        & " [lockedWaterContent] BOOLEAN,  " _
                        & " [lockedPorosity] BOOLEAN,  " _
                        & " [lockedVoidRatio] BOOLEAN,  " _
                        & " [lockedDryDensity] BOOLEAN,  " _
                        & " [lockedTotalDensity] BOOLEAN,  " _
                        & " [lockedTotalUnitWeight] BOOLEAN,  " _
                        & " [lockedSaturation] BOOLEAN,  " _
                        & " [lockedVWC] BOOLEAN);"
                ' The triggers follow only a successful CREATE. An insert for a SoilGUID that has
                ' no matching sample row still succeeds and flags nothing, as with grain size.
                If SQLite.DBModify(strSql, True) Then
                    ' SQLite column names ignore case, so VOLUMEMASS here updates the VolumeMass
                    ' column of SV5_SoilSampleInfo. The same applies to CLASSIFICATION,
                    ' PERMEABILITY and SWCC in the other triggers.
                    strSql = "CREATE TRIGGER [INST_VOLUMEMASS_FLAG]" & vbCrLf _
                    & "AFTER INSERT" & vbCrLf _
                    & "ON [SV5_VolumeMass]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET VOLUMEMASS = -1 WHERE Soil_GUID = new.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure here adds its message, but the delete trigger below is still
                    ' attempted. The file can then end with only the delete trigger, so the flag
                    ' is cleared on delete but never set on insert.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_VOLUMEMASS_FLAG")
                    ' Pairs with the insert trigger: deleting a soil's VolumeMass row sets that
                    ' soil's VolumeMass flag back to 0.
                    strSql = "CREATE TRIGGER [DEL_VOLUMEMASS_FLAG]" & vbCrLf _
                    & "AFTER DELETE" & vbCrLf _
                    & "ON [SV5_VolumeMass]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET VOLUMEMASS = 0 WHERE Soil_GUID = old.SoilGUID;" & vbCrLf _
                    & "END"
                    ' Trigger CREATEs, like this one, go through DBModify with a single argument,
                    ' whereas the table CREATEs pass True as a second argument.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_VOLUMEMASS_FLAG")
                Else
                    ' The table CREATE failed, so neither trigger was attempted, and the next call
                    ' retries all three.
                    ErrorMsg.Add("Error:  Table SV5_VolumeMass")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Bitumen") = False Then
                ' No trigger is created for this table, and SV5_SoilSampleInfo has no bitumen
                ' flag, so bitumen rows do not show up in the sample flags.
                strSql = "CREATE TABLE [SV5_Bitumen]( " & vbCrLf _
                    & "  [SoilGUID] GUID PRIMARY KEY,  " & vbCrLf _
                    & "  [Soil_Id] CHAR(50),   " & vbCrLf _
                    & "  [BitumenContent]DOUBLE, " & vbCrLf _
                    & "  [FineContent]DOUBLE, " & vbCrLf _
                    & "  [SandContent]DOUBLE, " & vbCrLf _
                    & "  [SandFineRatio]DOUBLE, " & vbCrLf _
                    & "  [FineWaterRatio]DOUBLE, " & vbCrLf _
                    & "  [FineBitumenContent]DOUBLE, " & vbCrLf _
                    & "  [SpecificGravitySand]DOUBLE, " & vbCrLf _
                    & "  [SpecificGravityFine]DOUBLE, " & vbCrLf _
                    & "  [SpecificGravityBitumen]DOUBLE, " & vbCrLf _
                    & "  [TotalMass]DOUBLE, " & vbCrLf _
                    & "  [isTailings]INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                    & "  [isBitumenContent]INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                    & "  [isFineContent]INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                    & "  [isSandContent]INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                    & "  [isSandFineRatio]INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                    & "  [isFineWaterRatio]INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                    & "  [isFineBitumenContent]INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                    & "  [isSpecificGravitySand]INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                    & "  [isSpecificGravityFine]INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                    & "  [isSpecificGravityBitumen]INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                    & "  [isTotalMass]INTEGER NOT NULL DEFAULT 0 " & vbCrLf _
                    & "); "
                ' The eleven is* columns, isTailings plus one per value column, are INTEGER NOT
                ' NULL DEFAULT 0. An insert naming only SoilGUID stores zeros in all of them and
                ' nulls in the ten value columns.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_Bitumen")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Textures") = False Then
                ' In SQLite, an INTEGER PRIMARY KEY column is the rowid itself. Texture_ID and the
                ' explicit ROWID in the inserts below are the same value, and Texture_ID must be
                ' unique.
                strSql = "CREATE TABLE [SV5_Textures] ( " _
                        & "[Texture_ID] INTEGER PRIMARY KEY, " _
                        & "[System] CHAR(5) NOT NULL, " _
                        & "[Texture] VARCHAR(200) NOT NULL, " _
                        & "[Abbreviation] CHAR(15) NOT NULL); "
                ' The 111 USDA and USCS rows are seeded only after a fresh CREATE. The 15 AASHTO
                ' rows are not part of this seed; they come from PatchExistingDatabase, which
                ' checks for them on every run.
                If SQLite.DBModify(strSql, True) Then
                    ' The id ranges group the systems: USDA has 12 rows at 6 to 37, USCS has 99
                    ' rows at 61 to 159, and PatchExistingDatabase adds AASHTO at 160 to 174.
                    ' Several USCS abbreviations repeat across rows, for example GW at 61 and 62,
                    ' so Abbreviation alone does not identify a row.
                    strSql = "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (6, 'USDA', 'Sand', 'Sa', 6);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (10, 'USDA', 'Loamy sand', 'L Sa', 10);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (14, 'USDA', 'Sandy loam', 'Sa L', 14);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (18, 'USDA', 'Loam', 'L', 18);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (21, 'USDA', 'Silt loam', 'Si L', 21);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (23, 'USDA', 'Silt', 'Si', 23);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (25, 'USDA', 'Sandy clay loam', 'Sa C L', 25);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (27, 'USDA', 'Clay loam', 'C L', 27);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (30, 'USDA', 'Silty clay loam', 'Si C L', 30);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (32, 'USDA', 'Sandy clay', 'Sa C', 32);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (34, 'USDA', 'Silty clay', 'Si C', 34);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (37, 'USDA', 'Clay', 'C', 37);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (61, 'USCS', 'Well-graded gravel', 'GW', 61);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (62, 'USCS', 'Well-graded gravel with sand', 'GW', 62);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (63, 'USCS', 'Poorly graded gravel', 'GP', 63);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (64, 'USCS', 'Poorly graded gravel with sand', 'GP', 64);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (65, 'USCS', 'Well-graded gravel with silt', 'GW-GM', 65);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (66, 'USCS', 'Well-graded gravel with silt and sand', 'GW-GM', 66);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (67, 'USCS', 'Well-graded gravel with clay', 'GW-GC', 67);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (68, 'USCS', 'Well-graded gravel with clay and sand', 'GW-GC', 68);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (69, 'USCS', 'Poorly graded gravel with silt', 'GP-GM', 69);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (70, 'USCS', 'Poorly graded gravel with silt and sand', 'GP-GM', 70);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (71, 'USCS', 'Poorly graded gravel with clay', 'GP-GC', 71);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (72, 'USCS', 'Poorly graded gravel with clay and sand', 'GP-GC', 72);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (73, 'USCS', 'Silty gravel', 'GM', 73);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (74, 'USCS', 'Silty gravel with sand', 'GM', 74);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (75, 'USCS', 'Clayey gravel', 'GC', 75);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (76, 'USCS', 'Clayey gravel with sand', 'GC', 76);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (77, 'USCS', 'Silty, clayey gravel', 'GC-GM', 77);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (78, 'USCS', 'Silty, clayey gavel with sand', 'GC-GM', 78);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (79, 'USCS', 'Well-graded sand', 'SW', 79);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (80, 'USCS', 'Well-graded sand with gravel', 'SW', 80);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (81, 'USCS', 'Poorly graded sand', 'SP', 81);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (82, 'USCS', 'Poorly graded sand with gravel', 'SP', 82);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (83, 'USCS', 'Well-graded sand with silt', 'SW-SM', 83);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (84, 'USCS', 'Well-graded sand with silt and gravel', 'SW-SM', 84);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (85, 'USCS', 'Well-graded sand with clay', 'SW-SC', 85);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (86, 'USCS', 'Well-graded sand with clay and gravel', 'SW-SC', 86);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (87, 'USCS', 'Poorly graded sand with silt', 'SP-SM', 87);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (88, 'USCS', 'Poorly graded sand with silt and gravel', 'SP-SM', 88);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (89, 'USCS', 'Poorly graded sand with clay', 'SP-SC', 89);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (90, 'USCS', 'Poorly graded sand with clay and gravel', 'SP-SC', 90);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (91, 'USCS', 'Silty sand', 'SM', 91);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (92, 'USCS', 'Silty sand with gravel', 'SM', 92);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (93, 'USCS', 'Clayey sand', 'SC', 93);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (94, 'USCS', 'Clayey sand with gravel', 'SC', 94);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (95, 'USCS', 'Silty, clayey sand', 'SC-SM', 95);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (96, 'USCS', 'Silty, clayey sand', 'SC-SM', 96);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (97, 'USCS', 'Organic clay', 'OL', 97);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (98, 'USCS', 'Organic clay with sand', 'OL', 98);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (99, 'USCS', 'Organic clay with gravel', 'OL', 99);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (100, 'USCS', 'Sandy organic clay', 'OL', 100);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (101, 'USCS', 'Sandy organic clay with gravel', 'OL', 101);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (102, 'USCS', 'Gravelly organic clay', 'OL', 102);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (103, 'USCS', 'Gravelly organic clay with sand', 'OL', 103);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (104, 'USCS', 'Organic silt', 'OL', 104);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (105, 'USCS', 'Organic silt with sand', 'OL', 105);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (106, 'USCS', 'Organic silt with gravel', 'OL', 106);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (107, 'USCS', 'Sandy organic silt', 'OL', 107);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (108, 'USCS', 'Sandy organic silt with gravel', 'OL', 108);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (109, 'USCS', 'Gravelly organic silt', 'OL', 109);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (110, 'USCS', 'Gravelly organic silt with sand', 'OL', 110);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (111, 'USCS', 'Organic clay', 'OH', 111);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (112, 'USCS', 'Organic clay with sand', 'OH', 112);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (113, 'USCS', 'Organic clay with gravel', 'OH', 113);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (114, 'USCS', 'Sandy organic clay', 'OH', 114);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (115, 'USCS', 'Sandy organic clay with gravel', 'OH', 115);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (116, 'USCS', 'Gravelly organic clay', 'OH', 116);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (117, 'USCS', 'Gravelly organic clay with sand', 'OH', 117);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (118, 'USCS', 'Organic silt', 'OH', 118);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (119, 'USCS', 'Organic silt with sand', 'OH', 119);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (120, 'USCS', 'Organic silt with gravel', 'OH', 120);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (121, 'USCS', 'Sandy organic silt', 'OH', 121);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (122, 'USCS', 'Sandy organic silt with gravel', 'OH', 122);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (123, 'USCS', 'Gravelly organic silt', 'OH', 123);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (124, 'USCS', 'Gravelly organic silt with sand', 'OH', 124);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (125, 'USCS', 'Lean clay', 'CL', 125);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (126, 'USCS', 'Lean clay with sand', 'CL', 126);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (127, 'USCS', 'Lean clay with gravel', 'CL', 127);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (128, 'USCS', 'Sandy lean clay', 'CL', 128);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (129, 'USCS', 'Sandy lean clay with gravel', 'CL', 129);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (130, 'USCS', 'Gravelly lean clay', 'CL', 130);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (131, 'USCS', 'Gravelly lean clay with sand', 'CL', 131);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (132, 'USCS', 'Silty clay', 'CL-ML', 132);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (133, 'USCS', 'Silty clay with sand', 'CL-ML', 133);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (134, 'USCS', 'Silty clay with gravel', 'CL-ML', 134);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (135, 'USCS', 'Sandy silty clay', 'CL-ML', 135);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (136, 'USCS', 'Sandy silty clay with gravel', 'CL-ML', 136);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (137, 'USCS', 'Gravelly silty clay', 'CL-ML', 137);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (138, 'USCS', 'Gravelly silty clay with sand', 'CL-ML', 138);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (139, 'USCS', 'Silt', 'ML', 139);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (140, 'USCS', 'Silt with sand', 'ML', 140);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (141, 'USCS', 'Silt with gravel', 'ML', 141);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (142, 'USCS', 'Sandy silt', 'ML', 142);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (143, 'USCS', 'Sandy silt with gravel', 'ML', 143);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (144, 'USCS', 'Gravelly silt', 'ML', 144);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (145, 'USCS', 'Gravelly silt with sand', 'ML', 145);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (146, 'USCS', 'Fat clay', 'CH', 146);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (147, 'USCS', 'Fat clay with sand', 'CH', 147);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (148, 'USCS', 'Fat clay with gravel', 'CH', 148);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (149, 'USCS', 'Sandy fat clay', 'CH', 149);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (150, 'USCS', 'Sandy fat clay with gravel', 'CH', 150);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (151, 'USCS', 'Gravelly fat clay', 'CH', 151);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (152, 'USCS', 'Gravelly fat clay with sand', 'CH', 152);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (153, 'USCS', 'Elastic silt', 'MH', 153);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (154, 'USCS', 'Elastic silt with sand', 'MH', 154);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (155, 'USCS', 'Elastic silt with gravel', 'MH', 155);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (156, 'USCS', 'Sandy elastic silt', 'MH', 156);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (157, 'USCS', 'Sandy elastic silt with gravel', 'MH', 157);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (158, 'USCS', 'Gravelly elastic silt', 'MH', 158);" & vbCrLf _
                            & "INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation],[ROWID]) VALUES (159, 'USCS', 'Gravelly elastic silt', 'MH', 159);"
                    ' The texture seed is one multi-statement string; if the call reports failure,
                    ' the table stays and is not reseeded, apart from the AASHTO rows that
                    ' PatchExistingDatabase checks separately.
                    If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Data Insert SV5_Textures")
                Else
                    ' Reached when the CREATE failed, so no rows were inserted. Because this adds
                    ' a message, the function returns False before the patch, and the AASHTO rows
                    ' are not attempted in this call either.
                    ErrorMsg.Add("Error:  Table SV5_Textures")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Gupta_Regression") = False Then
                ' Matric_Potential is an INTEGER PRIMARY KEY, so it is the rowid and must be
                ' unique. The 12 rows cover 4 to 1500 in uneven steps; a lookup by exact key finds
                ' only those values.
                strSql = "CREATE TABLE SV5_Gupta_Regression(Matric_Potential INTEGER PRIMARY KEY, " _
                        & " a DOUBLE,b DOUBLE,c DOUBLE,d DOUBLE,e DOUBLE);  "
                ' Seeded only after a fresh CREATE. Lookups by exact Matric_Potential find only
                ' the 12 stored keys. A value between them, such as 50, has no row; its neighbours
                ' are 33 and 60.
                If SQLite.DBModify(strSql, True) Then
                    ' Each row's ROWID equals its Matric_Potential; for example, the row for 33 is
                    ' stored at rowid 33.
                    strSql = "INSERT INTO [SV5_Gupta_Regression] ([Matric_Potential], [a], [b], [c], [d], [e], [ROWID]) VALUES (4, 7053.0, 10242.0, 10070.0, 6333.0, -3212.0, 4);" & vbCrLf _
                            & "INSERT INTO [SV5_Gupta_Regression] ([Matric_Potential], [a], [b], [c], [d], [e], [ROWID]) VALUES (7, 5678.0, 9228.0, 9135.0, 6103.0, -2696.0, 7);" & vbCrLf _
                            & "INSERT INTO [SV5_Gupta_Regression] ([Matric_Potential], [a], [b], [c], [d], [e], [ROWID]) VALUES (10, 5018.0, 8548.0, 8833.0, 4966.0, -2423.0, 10);" & vbCrLf _
                            & "INSERT INTO [SV5_Gupta_Regression] ([Matric_Potential], [a], [b], [c], [d], [e], [ROWID]) VALUES (20, 3890.0, 7066.0, 8408.0, 2817.0, -1878.0, 20);" & vbCrLf _
                            & "INSERT INTO [SV5_Gupta_Regression] ([Matric_Potential], [a], [b], [c], [d], [e], [ROWID]) VALUES (33, 3075.0, 5886.0, 8039.0, 2208.0, -1434.0, 33);" & vbCrLf _
                            & "INSERT INTO [SV5_Gupta_Regression] ([Matric_Potential], [a], [b], [c], [d], [e], [ROWID]) VALUES (60, 2181.0, 4557.0, 7557.0, 2191.0, -927.0, 60);" & vbCrLf _
                            & "INSERT INTO [SV5_Gupta_Regression] ([Matric_Potential], [a], [b], [c], [d], [e], [ROWID]) VALUES (100, 1563.0, 3620.0, 7154.0, 2388.0, -575.9, 100);" & vbCrLf _
                            & "INSERT INTO [SV5_Gupta_Regression] ([Matric_Potential], [a], [b], [c], [d], [e], [ROWID]) VALUES (200, 932.0, 2643.0, 6636.0, 2717.0, -221.4, 200);" & vbCrLf _
                            & "INSERT INTO [SV5_Gupta_Regression] ([Matric_Potential], [a], [b], [c], [d], [e], [ROWID]) VALUES (400, 483.0, 1943.0, 6128.0, 2925.0, -20.4, 400);" & vbCrLf _
                            & "INSERT INTO [SV5_Gupta_Regression] ([Matric_Potential], [a], [b], [c], [d], [e], [ROWID]) VALUES (700, 214.0, 1538.0, 5908.0, 2855.0, 153.0, 700);" & vbCrLf _
                            & "INSERT INTO [SV5_Gupta_Regression] ([Matric_Potential], [a], [b], [c], [d], [e], [ROWID]) VALUES (1000, 76.0, 1334.0, 5802.0, 2653.0, 214.5, 1000);" & vbCrLf _
                            & "INSERT INTO [SV5_Gupta_Regression] ([Matric_Potential], [a], [b], [c], [d], [e], [ROWID]) VALUES (1500, -59.0, 1142.0, 5766.0, 2228.0, 267.1, 1500);"
                    ' These keys are also the rowids, so running the same inserts on a filled
                    ' table would fail on the first duplicate. That cannot happen here, because
                    ' this block runs only for a table created in this call.
                    If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Data Insert SV5_Gupta_Regression")
                Else
                    ' The CREATE failed, so the 12 rows were not tried, and the next call retries
                    ' both the table and its rows.
                    ErrorMsg.Add("Error:  Table SV5_Gupta_Regression")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Classification") = False Then
                ' One row per soil. The AASHTO_* columns come only from PatchExistingDatabase, so
                ' code that reads them depends on the patch having run.
                strSql = "CREATE TABLE [SV5_Classification]( " _
                        & "[SoilGUID] GUID PRIMARY KEY, " _
                        & "[Soil_Id] CHAR(50), " _
                        & " [USDA_Texture] VARCHAR(200), " _
                        & "[USCS_Texture] VARCHAR(200), " _
                        & "[USDA_Classified] BOOLEAN, " _
                        & "[USCS_Classified] BOOLEAN, " _
                        & "[Plastic_Limit] DOUBLE, " _
                        & "[Liquid_Limit] DOUBLE, " _
                        & "[Plasticity_Index] DOUBLE, " _
                        & "[User_Defined] BOOLEAN);"
                ' As in the other test tables, both flag triggers are attempted only after this
                ' CREATE succeeds.
                If SQLite.DBModify(strSql, True) Then
                    ' Sets Classification to -1 for the matching sample. A trigger body runs as
                    ' part of the statement that fired it, so an error in this UPDATE makes that
                    ' insert into SV5_Classification fail as well.
                    strSql = "CREATE TRIGGER [INST_CLASSIFICATION_FLAG]" & vbCrLf _
                    & "AFTER INSERT" & vbCrLf _
                    & "ON [SV5_Classification]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET CLASSIFICATION = -1 WHERE Soil_GUID = new.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure adds a message, the table stays in place without this trigger, and
                    ' the delete trigger is still attempted.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_CLASSIFICATION_FLAG")
                    ' Clears the Classification flag when the row is deleted. SoilGUID is the
                    ' primary key here, so there is at most one row per soil, and that delete
                    ' always leaves the soil with no classification row.
                    strSql = "CREATE TRIGGER [DEL_CLASSIFICATION_FLAG]" & vbCrLf _
                    & "AFTER DELETE" & vbCrLf _
                    & "ON [SV5_Classification]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET CLASSIFICATION = 0 WHERE Soil_GUID = old.SoilGUID;" & vbCrLf _
                    & "END"
                    ' Each trigger failure is a separate message, so a file where both triggers
                    ' fail reports two entries for this table.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_CLASSIFICATION_FLAG")
                Else
                    ' The CREATE failed, so no trigger was tried, and the next call retries the
                    ' table and both triggers.
                    ErrorMsg.Add("Error:  Table SV5_Classification")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Permeability_k") = False Then
                ' One row per soil, keyed by SoilGUID. Its trigger shares the Permeability flag
                ' with SV5_Permeability.
                strSql = "CREATE TABLE [SV5_Permeability_k] ( " _
                        & " [SoilGUID] GUID PRIMARY KEY, " _
                        & " [Soil_Id] CHAR(50),  " _
                        & " [ksat_Test_Method] TEXT DEFAULT (''),  " _
                        & " [ksat_Technician] TEXT, " _
                        & " [ksat_Lab_Name] TEXT, " _
                        & " [ksat_Lab_Location] TEXT,  " _
                        & " [ksat_Lab_Notes] TEXT,  " _
                        & " [ksat_Test_Date] DATETIME,  " _
                        & " [ksat_Method] INTEGER NOT NULL DEFAULT 0,  " _
                        & " [Laboratory_ksat] DOUBLE,  " _
                        & " [Field_ksat] DOUBLE,  " _
                        & " [Inverse_ksat] DOUBLE,  " _
                        & " [Air_Entry_ksat] DOUBLE,  " _
                        & " [Hazens_Constant] DOUBLE,  " _
                        & " [Hazens_ksat] DOUBLE,  " _
                        & " [Kozeny_Constant] DOUBLE,  " _
                        & " [Kozeny_Carman_ksat] DOUBLE,  " _
                        & " [Rawls_1983_ksat] DOUBLE,  " _
                        & " [Rawls_1993_ksat] DOUBLE,  " _
                        & " [Slichter_ksat] DOUBLE,  " _
                        & " [Terzaghi_ksat] DOUBLE,  " _
                        & " [Kozeny_ksat] DOUBLE,  " _
                        & " [USBR_ksat] DOUBLE,  " _
                        & " [Beyer_ksat] DOUBLE,  " _
                        & " [Kruger_ksat] DOUBLE,  " _
                        & " [Zamarin_ksat] DOUBLE,  " _
                        & " [Perm_Stress_State] DOUBLE,  " _
                        & " [FairHatch_ksat] DOUBLE,  " _
                        & " [FairHatch_SandShapeF] DOUBLE,  " _
                        & " [k_NAVFAC] DOUBLE,  " _
                        & " [k_Chapuis] DOUBLE);"
                ' The triggers follow only a fresh CREATE, as elsewhere. Once both permeability
                ' tables exist, four triggers write the same PERMEABILITY column.
                If SQLite.DBModify(strSql, True) Then
                    ' Sets the same Permeability flag as the SV5_Permeability triggers below.
                    strSql = "CREATE TRIGGER [INST_PERM_K_FLAG]" & vbCrLf _
                    & "AFTER INSERT" & vbCrLf _
                    & "ON [SV5_Permeability_k]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET PERMEABILITY = -1 WHERE Soil_GUID = new.SoilGUID;" & vbCrLf _
                    & "END"
                    ' The failure is recorded, and the delete trigger below is still attempted.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_PERM_K_FLAG")
                    ' Matches on old.SoilGUID, the key of the deleted row. Soil_GUID is the key of
                    ' SV5_SoilSampleInfo, so one deleted row changes at most one sample's flag.
                    strSql = "CREATE TRIGGER [DEL_PERM_K_FLAG]" & vbCrLf _
                    & "AFTER DELETE" & vbCrLf _
                    & "ON [SV5_Permeability_k]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET PERMEABILITY = 0 WHERE Soil_GUID = old.SoilGUID;" & vbCrLf _
                    & "END"
                    ' Like the insert trigger above, a failure adds its own message and does not
                    ' stop the blocks that follow.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_PERM_K_FLAG")
                Else
                    ' The CREATE failed, so the next call retries the table together with both of
                    ' its triggers.
                    ErrorMsg.Add("Error:  Table SV5_Permeability_k")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Permeability_Lab_Experimental") = False Then
                ' Measurement rows: SoilGUID is NOT NULL but not unique, giving many suction and
                ' conductivity pairs per soil. No trigger touches a flag for this table.
                strSql = "CREATE TABLE [SV5_Permeability_Lab_Experimental] ( " _
                        & " [SoilGUID] GUID NOT NULL, " _
                        & " [Soil_Id] CHAR(50),  " _
                        & " [hydeSuction] DOUBLE,  " _
                        & " [hydeConductivity] DOUBLE);  "
                ' Only this table's own message is added on failure; neither SV5_Permeability_k
                ' nor SV5_Permeability depends on it.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_Permeability_Lab_Experimental")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_SWCC_Tempe") = False Then
                ' Many measurement rows per soil, with no trigger, so adding or removing points
                ' does not change the SWCC flag.
                strSql = "CREATE TABLE [SV5_SWCC_Tempe] ( " _
                        & "[SoilGUID] GUID NOT NULL,  " _
                        & "[Soil_Id] CHAR(50),  " _
                        & "[voledSuction] DOUBLE,  " _
                        & "[voledWater_Content] DOUBLE, " _
                        & "[gravWater_Content] DOUBLE );"
                ' A failure adds one message and, like every other error in this method, keeps the
                ' patch from running in this call.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_SWCC_Tempe")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_SWCC") = False Then
                ' The F2P_* and Zapata_* columns are declared here, so those probes in
                ' PatchExistingDatabase find them on a new file and skip. LargeVolumeChange and
                ' the Linear_SWCC_* columns are not declared here and always come from the patch.
                ' Zapata_wPI and Zapata_D60 are text with default '0.1', so readers must convert
                ' them to numbers.
                strSql = "CREATE TABLE [SV5_SWCC] ( " _
                & " [SoilGUID] GUID PRIMARY KEY, " _
                & " [Soil_Id] CHAR(50),  " _
                & " [SWCC_Test_Method] TEXT DEFAULT ('Pressure Plate'),  " _
                & " [SWCC_Technician] TEXT, " _
                & " [SWCC_Lab_Name] TEXT, " _
                & " [SWCC_Lab_Location] TEXT,  " _
                & " [SWCC_Lab_Notes] TEXT,  " _
                & " [SWCC_Test_Date] DATETIME,  " _
                & " [SWCC_Method] INTEGER NOT NULL DEFAULT 0,  " _
                & " [Water_Content_Type] INTEGER NOT NULL DEFAULT 0,  " _
                & " [Peltatra_SWCC_Fit] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Peltatra_Source] INTEGER,  " _
                & " [Peltatra_Error] DOUBLE,  " _
                & " [Peltatra_Residual_WC] DOUBLE,  " _
                & " [Peltatra_AEV] DOUBLE,  " _
                & " [Peltatra_Max_Slope] DOUBLE,  " _
                & " [Wilting_Point] DOUBLE,  " _
                & " [af] DOUBLE,  " _
                & " [nf] DOUBLE,  " _
                & " [mf] DOUBLE,  " _
                & " [hr] DOUBLE,  " _
                & " [Zapata_Grainsize] INTEGER NOT NULL DEFAULT 0,  " _
                & " [Zapata_wPI] VARCHAR(20) NOT NULL DEFAULT '0.1',  " _
                & " [Zapata_D60] VARCHAR(20) NOT NULL DEFAULT '0.1',  " _
                & " [Peltatra_Bimodal_Fit] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Peltatra_Bimodal_Source] INTEGER,  " _
                & " [Peltatra_Bimodal_Err] DOUBLE, " _
                & " [Peltatra_Bimodal_Spl] DOUBLE,  " _
                & " [afb] DOUBLE,  " _
                & " [nfb] DOUBLE,  " _
                & " [mfb] DOUBLE,  " _
                & " [jfb] DOUBLE,  " _
                & " [kfb] DOUBLE,  " _
                & " [lfb] DOUBLE,  " _
                & " [Genuchten_SWCC_Fit] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Genuchten_Source] INTEGER,  " _
                & " [Genuchten_Error] DOUBLE,  " _
                & " [Genuchten_Residual_WC] DOUBLE,  " _
                & " [Genuchten_AEV] DOUBLE,  " _
                & " [Genuchten_Max_Slope] DOUBLE,  " _
                & " [avg] DOUBLE,  " _
                & " [nvg] DOUBLE,  " _
                & " [mvg] DOUBLE,  " _
                & " [Burdine_SWCC_Fit] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Burdine_Error] DOUBLE,  " _
                & " [Burdine_Residual_WC] DOUBLE,  " _
                & " [Burdine_AEV] DOUBLE,  " _
                & " [Burdine_Max_Slope] DOUBLE,  " _
                & " [ab] DOUBLE,  " _
                & " [nb] DOUBLE,  " _
                & " [Mualem_SWCC_Fit] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Mualem_Error] DOUBLE,  " _
                & " [Mualem_Residual_WC] DOUBLE,  " _
                & " [Mualem_AEV] DOUBLE,  " _
                & " [Mualem_Max_Slope] DOUBLE,  " _
                & " [am] DOUBLE,  " _
                & " [nm] DOUBLE,  " _
                & " [Gardner_SWCC_Fit] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Gardner_Error] DOUBLE,  " _
                & " [Gardner_Residual_WC] DOUBLE,  " _
                & " [Gardner_AEV] DOUBLE,  " _
                & " [Gardner_Max_Slope] DOUBLE,  " _
                & " [ag] DOUBLE,  " _
                & " [ng] DOUBLE,  " _
                & " [Brooks_SWCC_Fit] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Brooks_Source] INTEGER,  " _
                & " [Brooks_Error] DOUBLE,  " _
                & " [Brooks_Residual_WC] DOUBLE,  " _
                & " [Brooks_AEV] DOUBLE,  " _
                & " [Brooks_Max_Slope] DOUBLE,  " _
                & " [ac] DOUBLE,  " _
                & " [nc] DOUBLE,  " _
                & " [Gitirana_Peltatra_SWCC_Fit] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Gitirana_Peltatra_Error] DOUBLE,  " _
                & " [Gitirana_Peltatra_Residual_WC] DOUBLE,  " _
                & " [Gitirana_Peltatra_AEV] DOUBLE,  " _
                & " [Gitirana_Peltatra_Max_Slope] DOUBLE,  " _
                & " [Gitirana_Peltatra_Source] INTEGER,  " _
                & "  [Yb] DOUBLE,  " _
                & " [Yres] DOUBLE,  " _
                & " [Sres] DOUBLE,  " _
                & " [agg] DOUBLE,  " _
                & " [Peltatra_PTF_Predict] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Peltatra_PTF_Source] INTEGER NOT NULL DEFAULT 1,  " _
                & " [Packing_Porosity] DOUBLE,  " _
                & " [Peltatra_PTF_Error] DOUBLE,  " _
                & " [Peltatra_PTF_AEV] DOUBLE,  " _
                & " [Peltatra_PTF_Max_Slope] DOUBLE,  " _
                & " [Gupta_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Gupta_Error] DOUBLE,  " _
                & " [Arya_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                & "   [Arya_Alpha] DOUBLE,  " _
                & " [Arya_Error] DOUBLE,  " _
                & " [Arya_AEV] DOUBLE,  " _
                & " [Arya_Max_Slope] DOUBLE,  " _
                & " [Scheinost_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                & "   [Scheinost_avg] DOUBLE,  " _
                & " [Scheinost_nvg] DOUBLE,  " _
                & " [Scheinost_mvg] DOUBLE,  " _
                & " [Scheinost_Residual_WC] DOUBLE,  " _
                & " [Scheinost_Error] DOUBLE,  " _
                & " [Scheinost_AEV] DOUBLE,  " _
                & " [Scheinost_Max_Slope] DOUBLE,  " _
                & " [Rawls_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                & "   [Rawls_Bubbling_Press] DOUBLE,  " _
                & " [Rawls_Lambda] DOUBLE,  " _
                & " [Rawls_Error] DOUBLE,  " _
                & " [Rawls_AEV] DOUBLE,  " _
                & " [Rawls_Max_Slope] DOUBLE,  " _
                & " [Vereecken_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                & "   [Vereecken_avg] DOUBLE,  " _
                & " [Vereecken_nvg] DOUBLE,  " _
                & " [Vereecken_mvg] DOUBLE,  " _
                & " [Vereecken_Residual_WC] DOUBLE,  " _
                & " [Vereecken_Error] DOUBLE,  " _
                & " [Vereecken_AEV] DOUBLE,  " _
                & " [Vereecken_Max_Slope] DOUBLE,  " _
                & "   [Tyler_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Tyler_Alpha] DOUBLE,  " _
                & " [Tyler_Error] DOUBLE,  " _
                & " [Tyler_AEV] DOUBLE,  " _
                & " [Tyler_Max_Slope] DOUBLE,  " _
                & "   [Aubertin_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Aubertin_Error] DOUBLE,  " _
                & " [Aubertin_AEV] DOUBLE,  " _
                & " [Aubertin_Max_Slope] DOUBLE,  " _
                & " [Aubertin_Method] INTEGER,  " _
                & " [F2P_Source]  INTEGER NOT NULL DEFAULT 9,  " _
                & " [F2P_SatSuction]  DOUBLE,  " _
                & " [F2P_AEVSaturation]  DOUBLE,  " _
                & " [F2P_AEV]  DOUBLE,  " _
                & " [F2P_ResidualSat]  DOUBLE,  " _
                & " [F2P_ResidualSuction]  DOUBLE ); "
                ' Both SWCC flag triggers are attempted only after this CREATE succeeds. On a file
                ' that already has SV5_SWCC, only the patch's column probes touch this table.
                If SQLite.DBModify(strSql, True) Then
                    ' Sets the SWCC flag on the sample row with the same GUID.
                    strSql = "CREATE TRIGGER [INST_SWCC_FLAG]" & vbCrLf _
                    & "AFTER INSERT" & vbCrLf _
                    & "ON [SV5_SWCC]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET SWCC = -1 WHERE Soil_GUID = new.SoilGUID;" & vbCrLf _
                    & "END"
                    ' This message, like those of the later trigger steps, ends with a space, so
                    ' code that compares message text exactly must include it.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_SWCC_FLAG ")
                    ' Clears the SWCC flag when a soil's SV5_SWCC row is deleted. That soil's rows
                    ' in SV5_SWCC_Tempe are left as they are.
                    strSql = "CREATE TRIGGER [DEL_SWCC_FLAG]" & vbCrLf _
                    & "AFTER DELETE" & vbCrLf _
                    & "ON [SV5_SWCC]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET SWCC = 0 WHERE Soil_GUID = old.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure adds its message; the table, and the insert trigger if it was
                    ' created, stay in the file.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_SWCC_FLAG ")
                Else
                    ' The CREATE failed, so no trigger exists for it, and the next call retries
                    ' all three.
                    ErrorMsg.Add("Error:  Table SV5_SWCC")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Permeability") = False Then
                ' One row per soil. F2P_Slope, F2P_Kmin and F2P_ApplyKmin are not declared here;
                ' PatchExistingDatabase always adds them.
                strSql = "CREATE TABLE [SV5_Permeability] ( " _
                        & " [SoilGUID] GUID PRIMARY KEY,  " _
                        & " [Soil_Id] CHAR(50),  " _
                        & " [Permeability_Method] INTEGER NOT NULL DEFAULT 0,  " _
                        & " [Permeability_Technician] TEXT,  " _
                        & " [Permeability_Lab_Name] TEXT,  " _
                        & " [Permeability_Lab_Location] TEXT,  " _
                        & " [Permeability_Lab_Notes] TEXT,  " _
                        & " [Permeability_Test_Date] DATETIME,  " _
                        & " [Peltatra_Linked_ksat] INTEGER,  " _
                        & " [Peltatra_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                        & " [Peltatra_Drying_Error] DOUBLE,  " _
                        & " [Campbell_Linked_ksat] INTEGER,  " _
                        & " [Campbell_p] DOUBLE,  " _
                        & " [Campbell_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                        & " [Campbell_Error] DOUBLE,  " _
                        & " [MCampbell_Linked_ksat] INTEGER,  " _
                        & " [MCampbell_p] DOUBLE,  " _
                        & " [MCampbell_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                        & " [MCampbell_Error] DOUBLE,  " _
                        & " [MCampbell_Source] INTEGER,  " _
                        & " [MCampbell_ksat_min] DOUBLE,  " _
                        & " [van_Genuchten_Linked_ksat] INTEGER,  " _
                        & " [van_Genuchten_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                        & " [van_Genuchten_Error] DOUBLE,  " _
                        & " [Corey_Linked_ksat] INTEGER,  " _
                        & " [Corey_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                        & " [Corey_Error] DOUBLE,  " _
                        & " [aga] DOUBLE,  " _
                        & " [nga] DOUBLE,  " _
                        & " [Gardner_Selected_Kset_Method] text,  " _
                        & " [Gardner_Linked_ksat] INTEGER,  " _
                        & " [Gardner_Fit] BOOLEAN NOT NULL DEFAULT 0,  " _
                        & " [Gardner_Permeability_Error] DOUBLE,  " _
                        & " [Kunze_Linked_ksat] INTEGER,  " _
                        & " [Kunze_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                        & " [Kunze_Error] DOUBLE,  " _
                        & " [Mualem_Linked_ksat] INTEGER,  " _
                        & " [Mualem_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                        & " [Mualem_Error] DOUBLE,  " _
                        & " [Leong_Linked_ksat] INTEGER,  " _
                        & " [Leong_p] DOUBLE DEFAULT (3.5),  " _
                        & " [Leong_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                        & " [Leong_Error] DOUBLE,  " _
                        & " [Leong_Source] INTEGER,  " _
                        & " [Lab_Permeability_Count] INTEGER,  " _
                        & " [Field_Permeability_Count] INTEGER,  " _
                        & " [Dry_Air_ksat] DOUBLE );"
                ' The triggers follow only a successful CREATE. Permeability_Method, the
                ' *_Predicted flags and Gardner_Fit are NOT NULL with default 0, so an insert
                ' naming only SoilGUID still succeeds and fires INST_PERM_FLAG.
                If SQLite.DBModify(strSql, True) Then
                    ' SV5_Permeability_k and SV5_Permeability both drive the same Permeability
                    ' flag. Whichever table sees the latest insert or delete decides its value, so
                    ' deleting a row from one clears the flag even while the other still holds a
                    ' row for that soil.
                    strSql = "CREATE TRIGGER [INST_PERM_FLAG]" & vbCrLf _
                    & "AFTER INSERT" & vbCrLf _
                    & "ON [SV5_Permeability]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET PERMEABILITY = -1 WHERE Soil_GUID = new.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure adds its message; DEL_PERM_FLAG below is still attempted.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_PERM_FLAG ")
                    ' Pairs with INST_PERM_FLAG and writes 0 to the same column that the
                    ' SV5_Permeability_k triggers write.
                    strSql = "CREATE TRIGGER [DEL_PERM_FLAG]" & vbCrLf _
                    & "AFTER DELETE" & vbCrLf _
                    & "ON [SV5_Permeability]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET PERMEABILITY = 0 WHERE Soil_GUID = old.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure here leaves only the insert trigger on this table, and it adds one
                    ' more message.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_PERM_FLAG ")
                Else
                    ' The CREATE failed, so the next call retries this table and both of its
                    ' triggers. The SV5_Permeability_k triggers, if already made, keep working on
                    ' their own.
                    ErrorMsg.Add("Error:  Table SV5_Permeability")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Compression_Oedometer_Compression") = False Then
                ' Measurement rows of stress and void ratio; many per soil.
                strSql = "CREATE TABLE [SV5_Compression_Oedometer_Compression]( " _
                        & " [SoilGUID] GUID NOT NULL,  " _
                        & " [Soil_Id] CHAR(50),  " _
                        & " [comoNet_Normal_Stress] DOUBLE, " _
                        & " [comoVoid_Ratio] DOUBLE);"
                ' Compression points are stored here and rebound points in the next table. Neither
                ' has a trigger, so only SV5_Compression sets the Compression_Oedometer flag.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_Compression_Oedometer_Compression")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Compression_Oedometer_Rebound") = False Then
                ' Rebound measurements, kept in a separate table from the compression branch; many
                ' rows per soil.
                strSql = "CREATE TABLE [SV5_Compression_Oedometer_Rebound]( " _
                        & " [SoilGUID] GUID NOT NULL,  " _
                        & " [Soil_Id] CHAR(50),  " _
                        & " [reboNet_Normal_Stress] DOUBLE, " _
                        & " [reboVoid_Ratio] DOUBLE);"
                ' A failure adds one message; no other block depends on this table.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_Compression_Oedometer_Rebound")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Compression_History") = False Then
                ' Lookup table keyed by the short text History_ID. Compression_History in
                ' SV5_Compression is plain TEXT with no declared link to this table.
                strSql = "CREATE TABLE [SV5_Compression_History]( " _
                        & "[History_ID] VARCHAR(10) PRIMARY KEY, " _
                        & "[History_Description] VARCHAR(50));"
                ' The seed follows only a fresh CREATE. History_ID is the primary key, so the ids
                ' NC, OC and UC must stay distinct; the explicit ROWIDs 1 to 3 only fix the stored
                ' order.
                If SQLite.DBModify(strSql, True) Then
                    strSql = "INSERT INTO [SV5_Compression_History] ([History_ID], [History_Description], [ROWID]) VALUES ('NC', 'Normally Consolidated', 1);" & vbCrLf _
                              & "INSERT INTO [SV5_Compression_History] ([History_ID], [History_Description], [ROWID]) VALUES ('OC', 'Overconsolidated', 2);" & vbCrLf _
                              & "INSERT INTO [SV5_Compression_History] ([History_ID], [History_Description], [ROWID]) VALUES ('UC', 'History Description Underconsolidated', 3);"
                    ' A failed seed can leave the table without its three rows. Because the table
                    ' now exists, later calls do not insert them again.
                    If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Data Insert SV5_Compression_History")
                Else
                    ' The CREATE failed, so the next call retries the table and its three rows.
                    ErrorMsg.Add("Error:  Table SV5_Compression_History")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Compression_Test") = False Then
                ' Lookup table keyed by Test_ID. Compression_Test in SV5_Compression is plain TEXT
                ' with no declared link to this table.
                strSql = "CREATE TABLE [SV5_Compression_Test]( " _
                        & "[Test_ID] VARCHAR(10) PRIMARY KEY,  " _
                        & "[Test_Description] VARCHAR(50) );"
                ' The seed follows only a fresh CREATE. Test_ID is the primary key, so the two ids
                ' CV and FS must differ.
                If SQLite.DBModify(strSql, True) Then
                    ' Two rows, whose explicit ROWIDs 1 and 2 match their insert order.
                    strSql = "INSERT INTO [SV5_Compression_Test] ([Test_ID], [Test_Description], [ROWID]) VALUES ('CV', 'Constant Volume', 1);" & vbCrLf _
                              & "INSERT INTO [SV5_Compression_Test] ([Test_ID], [Test_Description], [ROWID]) VALUES ('FS', 'Free Swell', 2);"
                    ' If the insert fails, the table stays without its full two rows and is not
                    ' reseeded later, since its name is then in tblList.
                    If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Data Insert SV5_Compression_Test")
                Else
                    ' The CREATE failed, so the next call retries the table and both rows.
                    ErrorMsg.Add("Error:  Table SV5_Compression_Test")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Compression") = False Then
                ' One row per soil. Compression_Test_Date is TEXT here, while the other test
                ' tables use DATETIME.
                strSql = "CREATE TABLE [SV5_Compression] ( " _
                & " [SoilGUID] GUID PRIMARY KEY,  " _
                & " [Soil_Id] CHAR(50),  " _
                & "  [Compression_Test_Method] TEXT,  " _
                & " [Compression_Lab_Name] TEXT, " _
                & " [Compression_Lab_Location] TEXT,  " _
                & "  [Compression_Lab_Notes] TEXT,  " _
                & " [Compression_Test_Date] TEXT,  " _
                & " [Compression_Test] TEXT,  " _
                & " [Compression_History] TEXT,  " _
                & " [Compression_Fit_Method] INTEGER DEFAULT 0,  " _
                & "[Overburden_Pressure] DOUBLE,  " _
                & " [Poissons_Ratio] DOUBLE,  " _
                & " [Percent_Collapse] DOUBLE,  " _
                & " [Water_Added] DOUBLE,  " _
                & " [Collapse_During_Swell] DOUBLE,  " _
                & "  [Void_Ratio_1kPa] DOUBLE, " _
                & " [Compression_Water_Content_Before] DOUBLE,  " _
                & " [Compression_Water_Content_After] DOUBLE,  " _
                & " [Compression_Dry_Density] DOUBLE,  " _
                & "   [Compression_Index] DOUBLE,  " _
                & " [Preconsolidation_Pressure] DOUBLE,  " _
                & " [Swelling_Index] DOUBLE,  " _
                & " [Swelling_Pressure] DOUBLE,  " _
                & " [Maximum_Stress] DOUBLE,  " _
                & " [Two_Slope_Fit] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Two_Slope_Error] DOUBLE,  " _
                & " [Two_Slope_Source] INTEGER DEFAULT 0,  " _
                & "[Two_Slope_Standard] INTEGER DEFAULT 0, " _
                & " [Rebound_Void_Ratio] DOUBLE,  " _
                & " [Rebound_Preconsolidation_Pressure] DOUBLE,  " _
                & " [Rebound_Swelling_Index] DOUBLE,  " _
                & " [Rebound_Swelling_Pressure] DOUBLE,  " _
                & " [Rebound_Fit] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Rebound_Error] DOUBLE,  " _
                & "[aco] DOUBLE,  " _
                & " [nco] DOUBLE,  " _
                & " [mco] DOUBLE,  " _
                & " [hrco] DOUBLE,  " _
                & " [Compression_Fit] BOOLEAN NOT NULL DEFAULT 0,  " _
                & " [Compression_Error] DOUBLE,  " _
                & "[Compression_Source] INTEGER DEFAULT 0,  " _
                & "[Awb] DOUBLE,  " _
                & "[Bwb] DOUBLE,  " _
                & "[Ewb] DOUBLE,  " _
                & "[Fwb] DOUBLE,  " _
                & "[Lim_Wb] DOUBLE DEFAULT 1,  " _
                & "[Weibull_Fit] BOOLEAN NOT NULL DEFAULT 0,  " _
                & "[Weibull_Error] DOUBLE,  " _
                & "[Weibull_Source] INTEGER DEFAULT 0,  " _
                & "[New_Soild_Content_P] DOUBLE,  " _
                & "[Merge_Point] INTEGER DEFAULT 0,  " _
                & "[Perysoft_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                & "[New_Soild_Content_C] DOUBLE,  " _
                & "[Classic_CS] DOUBLE,   " _
                & "[Classic_CC] DOUBLE,  " _
                & "[Classic_Predicted] BOOLEAN NOT NULL DEFAULT 0,  " _
                & "[Ap] DOUBLE,  " _
                & "[Bp] DOUBLE,  " _
                & "[Lim_p] DOUBLE DEFAULT 1,  " _
                & "[Power_Fit] BOOLEAN NOT NULL DEFAULT 0,  " _
                & "[Power_Error] DOUBLE,  " _
                & "[Power_Source] INTEGER DEFAULT 0  );"
                ' The triggers follow only a successful CREATE. Two_Slope_Fit, Rebound_Fit,
                ' Compression_Fit, Weibull_Fit, Perysoft_Predicted, Classic_Predicted and
                ' Power_Fit are NOT NULL with default 0, so an insert giving only SoilGUID is
                ' accepted and sets the flag.
                If SQLite.DBModify(strSql, True) Then
                    ' The flag column name differs from the table name: SV5_Compression drives the
                    ' Compression_Oedometer flag.
                    strSql = "CREATE TRIGGER [INST_Compression_FLAG]" & vbCrLf _
                    & "AFTER INSERT" & vbCrLf _
                    & "ON [SV5_Compression]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET Compression_Oedometer = -1 WHERE Soil_GUID = new.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure adds its message; the delete trigger below is still attempted.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_Compression_FLAG ")
                    ' Clears Compression_Oedometer when a soil's SV5_Compression row is deleted.
                    ' That soil's rows in the two oedometer measurement tables stay.
                    strSql = "CREATE TRIGGER [DEL_Compression_FLAG]" & vbCrLf _
                    & "AFTER DELETE" & vbCrLf _
                    & "ON [SV5_Compression]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET Compression_Oedometer = 0 WHERE Soil_GUID = old.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure leaves the flag settable on insert but never cleared on delete,
                    ' and it adds one message.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_Compression_FLAG ")
                Else
                    ' The CREATE failed, so the next call retries the table and both triggers.
                    ErrorMsg.Add("Error:  Table SV5_Compression")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_kVoid_Experimental") = False Then
                ' Measurement rows of void ratio and conductivity, many per soil, with no flag
                ' trigger.
                strSql = "CREATE TABLE [SV5_kVoid_Experimental]( " _
                        & " [SoilGUID] GUID NOT NULL,  " _
                        & " [Soil_Id] CHAR(50),  " _
                        & " [hydeeVoid_Ratio] DOUBLE, " _
                        & " [hydeeConductivity] DOUBLE);  "
                ' A failure adds only this table's message; SV5_kVoid below does not depend on it.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_kVoid_Experimental")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_kVoid") = False Then
                ' One row per soil. Its triggers drive the kVoid flag.
                strSql = "CREATE TABLE [SV5_kVoid] ( " _
                & " [SoilGUID] GUID PRIMARY KEY,  " _
                & " [Soil_Id] CHAR(50),  " _
                & "  [kVoid_Test_Method] TEXT,  " _
                & " [kVoid_Lab_Name] TEXT, " _
                & " [kVoid_Lab_Location] TEXT,  " _
                & "  [kVoid_Lab_Notes] TEXT,  " _
                & " [kVoid_Test_Date] DATETIME, " _
                & " [kVoid_Fit_Method] INTEGER NOT NULL DEFAULT 0, " _
                & " [Taylor_Coefficient] DOUBLE, " _
                & " [Taylor_Predicted] BOOLEAN NOT NULL DEFAULT 0, " _
                & " [Taylor_Error] DOUBLE, " _
                & " [Single_Power_C] DOUBLE,  " _
                & " [Single_Power_D] DOUBLE, " _
                & " [Single_Power_Fit] BOOLEAN NOT NULL DEFAULT 0, " _
                & " [Single_Power_Source] INTEGER NOT NULL DEFAULT 0, " _
                & " [Single_Power_Error] DOUBLE  );"
                ' The triggers follow only a fresh CREATE. kVoid_Fit_Method, Taylor_Predicted,
                ' Single_Power_Fit and Single_Power_Source are NOT NULL with default 0, so an
                ' insert giving only SoilGUID is accepted.
                If SQLite.DBModify(strSql, True) Then
                    strSql = "CREATE TRIGGER [INST_kVoid_FLAG]" & vbCrLf _
                    & "AFTER INSERT" & vbCrLf _
                    & "ON [SV5_kVoid]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET kVoid = -1 WHERE Soil_GUID = new.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure adds its message; the delete trigger is still attempted.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_kVoid_FLAG ")
                    ' Clears the kVoid flag on delete. Rows in SV5_kVoid_Experimental for that
                    ' soil are left as they are.
                    strSql = "CREATE TRIGGER [DEL_kVoid_FLAG]" & vbCrLf _
                    & "AFTER DELETE" & vbCrLf _
                    & "ON [SV5_kVoid]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET kVoid = 0 WHERE Soil_GUID = old.SoilGUID;" & vbCrLf _
                    & "END"
                    ' Each failed trigger adds its own message, so both can appear for this table.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_kVoid_FLAG ")
                Else
                    ' The CREATE failed, so the next call retries the table and both triggers.
                    ErrorMsg.Add("Error:  Table SV5_kVoid")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Shrinkage") = False Then
                ' One row per soil. The NOT NULL columns all carry defaults, so an insert that
                ' gives only SoilGUID succeeds.
                strSql = "CREATE TABLE [SV5_Shrinkage] ( " _
                & " [SoilGUID] GUID PRIMARY KEY,  " _
                & " [Soil_Id] CHAR(50),  " _
                & "  [Shrinkage_Test_Method] VARCHAR(100) NOT NULL DEFAULT 'Shrinkage test', " _
                & " [Shrinkage_Technician] VARCHAR(50), " _
                & " [Shrinkage_Lab_Notes] TEXT, " _
                & " [Shrinkage_Test_Date] DATETIME, " _
                & " [Shrinkage_Fit_Method] INTEGER NOT NULL DEFAULT 0, " _
                & " [ash] DOUBLE, " _
                & " [bsh] DOUBLE, " _
                & " [csh] DOUBLE, " _
                & " [Shrinkage_Source] INTEGER NOT NULL DEFAULT 0, " _
                & " [Shrinkage_Fit] BOOLEAN NOT NULL DEFAULT FALSE, " _
                & " [Shrinkage_Fit_Error] DOUBLE, " _
                & " [Shrinkage_Limit] DOUBLE, " _
                & " [True_Air_Entry_Value] DOUBLE, " _
                & " [Estimated_ash] DOUBLE, " _
                & " [Estimated_bsh] DOUBLE, " _
                & " [Estimated_csh] DOUBLE, " _
                & " [Estimated_Shrinkage_Limit] DOUBLE, " _
                & " [Estimated_Air_Entry_Value] DOUBLE, " _
                & " [Shrinkage_Estimated] BOOLEAN NOT NULL DEFAULT FALSE, " _
                & " [Shrinkage_Estimated_Error] DOUBLE);"
                ' The triggers follow only a fresh CREATE. Shrinkage_Test_Method defaults to
                ' 'Shrinkage test', so a row inserted without it still holds that text.
                If SQLite.DBModify(strSql, True) Then
                    strSql = "CREATE TRIGGER [INST_Shrinkage_FLAG]" & vbCrLf _
                    & "AFTER INSERT" & vbCrLf _
                    & "ON [SV5_Shrinkage]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET Shrinkage = -1 WHERE Soil_GUID = new.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure adds its message; the delete trigger is still attempted.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_Shrinkage_FLAG ")
                    ' Clears Shrinkage on delete. SV5_Shrinkage_Experimental rows, which need not
                    ' carry a SoilGUID, are not touched.
                    strSql = "CREATE TRIGGER [DEL_Shrinkage_FLAG]" & vbCrLf _
                    & "AFTER DELETE" & vbCrLf _
                    & "ON [SV5_Shrinkage]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET Shrinkage = 0 WHERE Soil_GUID = old.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure here leaves the flag set by inserts but not cleared by deletes.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_Shrinkage_FLAG ")
                Else
                    ' The CREATE failed, so the next call retries the table and both triggers.
                    ErrorMsg.Add("Error:  Table SV5_Shrinkage")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Shrinkage_Experimental") = False Then
                ' SoilGUID here is neither NOT NULL nor a key, so rows with no soil are accepted.
                ' Both measurement columns are NOT NULL.
                strSql = "CREATE TABLE [SV5_Shrinkage_Experimental] ( " & vbCrLf _
                        & "  [SoilGUID] GUID, " & vbCrLf _
                        & "  [Soil_Id] CHAR(50), " & vbCrLf _
                        & "  [shreGravimetric_Water_Content] DOUBLE NOT NULL," & vbCrLf _
                        & "  [shreVoid_Ratio] DOUBLE NOT NULL);"
                ' A failure adds one message; no trigger links this table to the Shrinkage flag.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_Shrinkage_Experimental")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_UnfrozenWater_Cooling") = False Then
                ' Cooling measurements; both values are required on every row.
                strSql = "CREATE TABLE [SV5_UnfrozenWater_Cooling] (  " & vbCrLf _
                        & "  [SoilGUID] GUID,  " & vbCrLf _
                        & "  [Soil_Id] CHAR(50),  " & vbCrLf _
                        & "  [frocTemperature] DOUBLE NOT NULL, " & vbCrLf _
                        & "  [frocUnfrozen_VWC] DOUBLE NOT NULL);   "
                ' SoilGUID here is nullable and not unique, as in the other measurement tables
                ' below, and no trigger links this table to the Unfrozen flag.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_UnfrozenWater_Cooling")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_UnfrozenWater_Warming") = False Then
                ' Warming measurements, kept separate from cooling; both values are required.
                strSql = "CREATE TABLE [SV5_UnfrozenWater_Warming] (  " & vbCrLf _
                        & "  [SoilGUID] GUID,  " & vbCrLf _
                        & "  [Soil_Id] CHAR(50),  " & vbCrLf _
                        & "  [frowTemperature] DOUBLE NOT NULL, " & vbCrLf _
                        & "  [frowUnfrozen_VWC] DOUBLE NOT NULL) ;   "
                ' A failure adds only its own message. The cooling and warming tables are created
                ' independently, so one can exist without the other.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_UnfrozenWater_Warming")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Thermal_Experimental") = False Then
                ' Measurement rows of suction and conductivity; both values are required.
                strSql = "CREATE TABLE [SV5_Thermal_Experimental] (  " & vbCrLf _
                        & "  [SoilGUID] GUID,  " & vbCrLf _
                        & "  [Soil_Id] CHAR(50),  " & vbCrLf _
                        & "  [theeSuction] DOUBLE NOT NULL, " & vbCrLf _
                        & "  [theeThermal_Conductivity] DOUBLE NOT NULL);   "
                ' A failure adds one message; SV5_Thermal below is still attempted.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_Thermal_Experimental")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Thermal") = False Then
                ' One row per soil. Johansen_Error is declared BOOLEAN and Johansen_Predicted
                ' DOUBLE, so readers must follow these declared types.
                strSql = "CREATE TABLE [SV5_Thermal] ( " & vbCrLf _
                        & "  [SoilGUID] GUID PRIMARY KEY,  " & vbCrLf _
                        & "  [Soil_Id] CHAR(50),   " & vbCrLf _
                        & "  [Thermal_Test_Method] VARCHAR(100) NOT NULL DEFAULT 'Thermal test', " & vbCrLf _
                        & "  [Thermal_Technician] VARCHAR(50), " & vbCrLf _
                        & "  [Thermal_Lab_Notes] TEXT, " & vbCrLf _
                        & "  [Thermal_Test_Date] DATETIME, " & vbCrLf _
                        & "  [Thermal_Fit_Method] INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                        & "  [Quartz_Content] DOUBLE, " & vbCrLf _
                        & "  [Quartz_Test] BOOLEAN NOT NULL DEFAULT FALSE, " & vbCrLf _
                        & "  [Johansen_Fit_Type] INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                        & "  [Johansen_Predicted] DOUBLE, " & vbCrLf _
                        & "  [Johansen_Error] BOOLEAN NOT NULL DEFAULT FALSE, " & vbCrLf _
                        & "  [Soil_State] VARCHAR(20) NOT NULL DEFAULT 'Natural', " & vbCrLf _
                        & "  [Soil_Gradation] VARCHAR(20) NOT NULL DEFAULT 'Fine', " & vbCrLf _
                        & "  [at] DOUBLE, " & vbCrLf _
                        & "  [nt] DOUBLE, " & vbCrLf _
                        & "  [mt] DOUBLE, " & vbCrLf _
                        & "  [Thermal_Fit] BOOLEAN NOT NULL DEFAULT FALSE, " & vbCrLf _
                        & "  [Thermal_Data_Source] INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                        & "  [Thermal_Fit_Error] DOUBLE " & vbCrLf _
                        & "  );   "
                ' The triggers follow only a fresh CREATE. Every NOT NULL column in SV5_Thermal
                ' has a default, so an insert naming only SoilGUID is accepted and fires the
                ' insert trigger.
                If SQLite.DBModify(strSql, True) Then
                    ' SV5_Thermal drives the ThermalConductivity flag, not a column named Thermal.
                    strSql = "CREATE TRIGGER [INST_Thermal_FLAG]" & vbCrLf _
                    & "AFTER INSERT" & vbCrLf _
                    & "ON [SV5_Thermal]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET ThermalConductivity = -1 WHERE Soil_GUID = new.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure adds its message; the delete trigger is still attempted.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_Thermal_FLAG ")
                    ' Clears ThermalConductivity on delete; rows in SV5_Thermal_Experimental for
                    ' that soil remain.
                    strSql = "CREATE TRIGGER [DEL_Thermal_FLAG]" & vbCrLf _
                    & "AFTER DELETE" & vbCrLf _
                    & "ON [SV5_Thermal]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET ThermalConductivity = 0 WHERE Soil_GUID = old.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure leaves only the insert trigger on this table.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_Thermal_FLAG ")
                Else
                    ' The CREATE failed, so the next call retries the table and both triggers.
                    ErrorMsg.Add("Error:  Table SV5_Thermal")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Specific_Heat") = False Then
                ' One row per soil; SH_of_Soil is the single stored value.
                strSql = "CREATE TABLE [SV5_Specific_Heat] ( " & vbCrLf _
                        & "  [SoilGUID] GUID PRIMARY KEY,  " & vbCrLf _
                        & "  [Soil_Id] CHAR(50),   " & vbCrLf _
                        & "  [Specific_Test_Method] VARCHAR(100) NOT NULL DEFAULT 'Specific Heat test', " & vbCrLf _
                        & "  [Specific_Technician] VARCHAR(50), " & vbCrLf _
                        & "  [Specific_Lab_Notes] TEXT, " & vbCrLf _
                        & "  [Specific_Test_Date] DATETIME, " & vbCrLf _
                        & "  [Specific_Fit_Type] INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                        & "  [SH_of_Soil] DOUBLE, " & vbCrLf _
                        & "  [Specific_Test] BOOLEAN NOT NULL DEFAULT FALSE, " & vbCrLf _
                        & "  [Specific_Predicted] BOOLEAN NOT NULL DEFAULT FALSE " & vbCrLf _
                        & "  );   "
                ' The triggers follow only a fresh CREATE. All NOT NULL columns have defaults, so
                ' an insert giving only SoilGUID is accepted.
                If SQLite.DBModify(strSql, True) Then
                    ' SV5_Specific_Heat drives the VolumetricSpecificHeat flag.
                    strSql = "CREATE TRIGGER [INST_Specific_Heat_FLAG]" & vbCrLf _
                    & "AFTER INSERT" & vbCrLf _
                    & "ON [SV5_Specific_Heat]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET VolumetricSpecificHeat = -1 WHERE Soil_GUID = new.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure adds its message; the delete trigger is still attempted.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_Specific_Heat_FLAG ")
                    ' Clears VolumetricSpecificHeat when the soil's specific-heat row is deleted.
                    strSql = "CREATE TRIGGER [DEL_Specific_Heat_FLAG]" & vbCrLf _
                    & "AFTER DELETE" & vbCrLf _
                    & "ON [SV5_Specific_Heat]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET VolumetricSpecificHeat = 0 WHERE Soil_GUID = old.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure leaves the flag set on insert but not cleared on delete.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_Specific_Heat_FLAG ")
                Else
                    ' The CREATE failed, so the next call retries the table and both triggers.
                    ErrorMsg.Add("Error:  Table SV5_Specific_Heat")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Unfrozen") = False Then
                ' One row per soil, with separate fit parameters and sources for cooling (afc,
                ' nfc, mfc) and warming (afw, nfw, mfw).
                strSql = "CREATE TABLE [SV5_Unfrozen] ( " & vbCrLf _
                        & "  [SoilGUID] GUID PRIMARY KEY,  " & vbCrLf _
                        & "  [Soil_Id] CHAR(50),   " & vbCrLf _
                        & "  [Unfrozen_Test_Method] VARCHAR(100) NOT NULL DEFAULT 'Unfrozen test', " & vbCrLf _
                        & "  [Unfrozen_Technician] VARCHAR(50), " & vbCrLf _
                        & "  [Unfrozen_Lab_Notes] TEXT, " & vbCrLf _
                        & "  [Unfrozen_Test_Date] DATETIME, " & vbCrLf _
                        & "  [Unfrozen_Fit_Method] INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                        & "  [Unfrozen_Fit_Type] INTEGER NOT NULL DEFAULT 0,  " & vbCrLf _
                        & "  [Unfrozen_Parameter] DOUBLE, " & vbCrLf _
                        & "  [Unfrozen_Estimated_Cooling] BOOLEAN NOT NULL DEFAULT FALSE, " & vbCrLf _
                        & "  [Unfrozen_Estimated_Warming] BOOLEAN NOT NULL DEFAULT FALSE, " & vbCrLf _
                        & "  [Unfrozen_Estimated_Cooling_Error] DOUBLE, " & vbCrLf _
                        & "  [Unfrozen_Estimated_Warming_Error] DOUBLE, " & vbCrLf _
                        & "  [Cooling_Data_Source] INTEGER NOT NULL DEFAULT 0,  " & vbCrLf _
                        & "  [afc] DOUBLE, " & vbCrLf _
                        & "  [nfc] DOUBLE, " & vbCrLf _
                        & "  [mfc] DOUBLE, " & vbCrLf _
                        & "  [Cooling_Fit] BOOLEAN NOT NULL DEFAULT FALSE, " & vbCrLf _
                        & "  [Cooling_Fit_Error] DOUBLE,  " & vbCrLf _
                        & "  [Warming_Data_Source] INTEGER NOT NULL DEFAULT 0,  " & vbCrLf _
                        & "  [afw] DOUBLE, " & vbCrLf _
                        & "  [nfw] DOUBLE, " & vbCrLf _
                        & "  [mfw] DOUBLE, " & vbCrLf _
                        & "  [Warming_Fit] BOOLEAN NOT NULL DEFAULT FALSE, " & vbCrLf _
                        & "  [Warming_Fit_Error] DOUBLE " & vbCrLf _
                        & "); "
                ' The triggers follow only a fresh CREATE. Every NOT NULL column here has a
                ' default, so the insert trigger can fire for a row that holds only SoilGUID.
                If SQLite.DBModify(strSql, True) Then
                    strSql = "CREATE TRIGGER [INST_Unfrozen_FLAG]" & vbCrLf _
                    & "AFTER INSERT" & vbCrLf _
                    & "ON [SV5_Unfrozen]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET Unfrozen = -1 WHERE Soil_GUID = new.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure adds its message; the delete trigger is still attempted.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_Unfrozen_FLAG ")
                    ' Clears Unfrozen on delete; the cooling and warming measurement tables keep
                    ' their rows.
                    strSql = "CREATE TRIGGER [DEL_Unfrozen_FLAG]" & vbCrLf _
                    & "AFTER DELETE" & vbCrLf _
                    & "ON [SV5_Unfrozen]" & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET Unfrozen = 0 WHERE Soil_GUID = old.SoilGUID;" & vbCrLf _
                    & "END"
                    ' A failure leaves only the insert trigger on this table.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_Unfrozen_FLAG ")
                Else
                    ' The CREATE failed, so the next call retries the table and both triggers.
                    ErrorMsg.Add("Error:  Table SV5_Unfrozen")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Adsorption") = False Then
                ' One row per soil. Model_Type selects which of Kd, K, N, Alpha, Beta and c apply;
                ' the schema allows all of them to be null.
                strSql = "CREATE TABLE [SV5_Adsorption]  ( " & vbCrLf _
                         & " [SoilGUID] GUID PRIMARY KEY,  " & vbCrLf _
                         & " [Soil_Id] CHAR(50),   " & vbCrLf _
                         & " [Adsorption_Test_Method] VARCHAR(255) NOT NULL DEFAULT 'Adsorption test', " & vbCrLf _
                         & " [Adsorption_Technician] VARCHAR(50), " & vbCrLf _
                         & " [Adsorption_Lab_Notes] TEXT, " & vbCrLf _
                         & " [Adsorption_Test_Date] DATETIME, " & vbCrLf _
                         & " [Adsorption_Fit_Method] INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                         & " [Model_Type] INTEGER NOT NULL DEFAULT 0, " & vbCrLf _
                         & " [Kd] DOUBLE, " & vbCrLf _
                         & " [K] DOUBLE, " & vbCrLf _
                         & " [N] DOUBLE, " & vbCrLf _
                         & " [Alpha] DOUBLE, " & vbCrLf _
                         & " [Beta] DOUBLE, " & vbCrLf _
                         & " [c] DOUBLE, " & vbCrLf _
                         & " [Adsorption_Temperature] DOUBLE   " & vbCrLf _
                         & " ); "
                ' The triggers follow only a fresh CREATE. Adsorption_Test_Method,
                ' Adsorption_Fit_Method and Model_Type are NOT NULL but have defaults, so an
                ' insert giving only SoilGUID is accepted with Model_Type 0.
                If SQLite.DBModify(strSql, True) Then
                    ' The spaces before each line break in this trigger text are whitespace to
                    ' SQLite and do not change the statement.
                    strSql = "CREATE TRIGGER [INST_Adsorption_FLAG] " & vbCrLf _
                    & "AFTER INSERT " & vbCrLf _
                    & "ON [SV5_Adsorption] " & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET Adsorption = -1 WHERE Soil_GUID = new.SoilGUID; " & vbCrLf _
                    & "END"
                    ' A failure adds its message; the delete trigger is still attempted.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_Adsorption_FLAG ")
                    ' Clears Adsorption on delete; SV5_Adsorption_Experimental rows for that soil
                    ' remain.
                    strSql = "CREATE TRIGGER [DEL_Adsorption_FLAG] " & vbCrLf _
                    & "AFTER DELETE " & vbCrLf _
                    & "ON [SV5_Adsorption] " & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "     UPDATE SV5_SoilSampleInfo SET Adsorption = 0 WHERE Soil_GUID = old.SoilGUID; " & vbCrLf _
                    & "END"
                    ' A failure leaves the flag set on insert but not cleared on delete.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_Adsorption_FLAG ")
                Else
                    ' The CREATE failed, so the next call retries the table and both triggers.
                    ErrorMsg.Add("Error:  Table SV5_Adsorption")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Adsorption_Experimental") = False Then
                ' Measurement rows; concentration, suction and sorbed solute are all required.
                strSql = "CREATE TABLE [SV5_Adsorption_Experimental] (  " & vbCrLf _
                        & "  [SoilGUID] GUID,  " & vbCrLf _
                        & "  [Soil_Id] CHAR(50),  " & vbCrLf _
                        & "  [adseConcentration] DOUBLE NOT NULL, " & vbCrLf _
                        & "  [adseSuction] DOUBLE NOT NULL, " & vbCrLf _
                        & "  [adseSolute_Sorbed] DOUBLE NOT NULL) ;   "
                ' All three measurements are NOT NULL with no default, so an insert that omits any
                ' of them is rejected, while SoilGUID itself may be null.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_Adsorption_Experimental")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Diffusion") = False Then
                ' [add] must stay bracketed because ADD is an SQL keyword; unbracketed, the
                ' statement fails to parse. The leading tab is whitespace and does not matter to
                ' SQLite.
                strSql = vbTab & "CREATE TABLE [SV5_Diffusion]( " & vbCrLf _
                        & "[SoilGUID] GUID PRIMARY KEY, " & vbCrLf _
                        & "[Soil_Id] CHAR(50), " & vbCrLf _
                        & "[Diffusion_Test_Method] VARCHAR(100) NOT NULL DEFAULT 'Diffusion test', " & vbCrLf _
                        & "[Diffusion_Technician] VARCHAR(50), " & vbCrLf _
                        & "[Diffusion_Lab_Notes] TEXT, " & vbCrLf _
                        & "[Diffusion_Test_Date] DATETIME, " & vbCrLf _
                        & "[Diffusion_Specimen_ID] VARCHAR(15), " & vbCrLf _
                        & "[Diffusion_Fit_Type] INTEGER NOT NULL DEFAULT 1, " & vbCrLf _
                        & "[Diffusion_Parameter] DOUBLE NOT NULL DEFAULT 1, " & vbCrLf _
                        & "[Cf] DOUBLE NOT NULL DEFAULT 0.1, " & vbCrLf _
                        & "[Ds] DOUBLE, " & vbCrLf _
                        & "[Diffusion_Test] BOOLEAN NOT NULL DEFAULT FALSE, " & vbCrLf _
                        & "[Diffusion_Predicted] BOOLEAN NOT NULL DEFAULT FALSE, " & vbCrLf _
                        & "[Diffusion_Error] DOUBLE, " & vbCrLf _
                        & "[add] DOUBLE DEFAULT 10, " & vbCrLf _
                        & "[ndd] DOUBLE DEFAULT 1, " & vbCrLf _
                        & "[mdd] DOUBLE DEFAULT 1, " & vbCrLf _
                        & "[Diffusion_Drying_Fit] BOOL NOT NULL DEFAULT FALSE, " & vbCrLf _
                        & "[Diffusion_Drying_Source] INTEGER NOT NULL DEFAULT 1, " & vbCrLf _
                        & "[Diffusion_Drying_Fit_Error] DOUBLE, " & vbCrLf _
                        & "[adw] DOUBLE DEFAULT 10, " & vbCrLf _
                        & "[ndw] DOUBLE DEFAULT 1, " & vbCrLf _
                        & "[mdw] DOUBLE DEFAULT 1, " & vbCrLf _
                        & "[Diffusion_Wetting_Fit] BOOL NOT NULL DEFAULT FALSE, " & vbCrLf _
                        & "[Diffusion_Wetting_Fit_Error] DOUBLE " & vbCrLf _
                        & vbTab & "); "
                ' The triggers follow only a fresh CREATE. Diffusion_Fit_Type, Diffusion_Parameter
                ' and Diffusion_Drying_Source default to 1 and Cf to 0.1. The fit parameters
                ' default to 10 for add and adw and to 1 for ndd, mdd, ndw and mdw, so a new row
                ' starts from those values rather than from null.
                If SQLite.DBModify(strSql, True) Then
                    strSql = "CREATE TRIGGER [INST_Diffusion_FLAG] " & vbCrLf _
                    & "AFTER INSERT " & vbCrLf _
                    & "ON [SV5_Diffusion] " & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "    UPDATE SV5_SoilSampleInfo SET Diffusion = -1 WHERE Soil_GUID = new.SoilGUID; " & vbCrLf _
                    & "END"
                    ' A failure adds its message; the delete trigger is still attempted.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_Diffusion_FLAG ")
                    ' Clears Diffusion on delete; SV5_Diffusion_Experimental rows for that soil
                    ' remain.
                    strSql = "CREATE TRIGGER [DEL_Diffusion_FLAG] " & vbCrLf _
                    & "AFTER DELETE " & vbCrLf _
                    & "ON [SV5_Diffusion] " & vbCrLf _
                    & "BEGIN" & vbCrLf _
                    & "     UPDATE SV5_SoilSampleInfo SET Diffusion = 0 WHERE Soil_GUID = old.SoilGUID; " & vbCrLf _
                    & "END"
                    ' A failure leaves only the insert trigger on this table.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_Diffusion_FLAG ")
                Else
                    ' The CREATE failed, so the next call retries the table and both triggers.
                    ErrorMsg.Add("Error:  Table SV5_Diffusion")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Diffusion_Experimental") = False Then
                ' Measurement rows of suction against difeDe; both are required.
                strSql = "CREATE TABLE [SV5_Diffusion_Experimental] (  " & vbCrLf _
                        & "  [SoilGUID] GUID,  " & vbCrLf _
                        & "  [Soil_Id] CHAR(50),  " & vbCrLf _
                        & "  [difeSuction] DOUBLE NOT NULL, " & vbCrLf _
                        & "  [difeDe] DOUBLE NOT NULL) ;   "
                ' A failure adds one message; the SV5_Diffusion triggers ignore this table.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_Diffusion_Experimental")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Shear_Box") = False Then
                ' One row per soil. Ultimate_Shear and Residual_Shear default to 0, not null, so
                ' an unset value reads as zero.
                strSql = "CREATE TABLE [SV5_Shear_Box](" & vbCrLf _
                            & "[SoilGUID] GUID PRIMARY KEY, " & vbCrLf _
                            & "[Soil_Id] CHAR(50), " & vbCrLf _
                            & "[Shear_Test_Method] VARCHAR(100) NOT NULL DEFAULT 'Shear box test'," & vbCrLf _
                            & "[Shear_Technician] VARCHAR(50)," & vbCrLf _
                            & "[Shear_Lab_Notes] TEXT," & vbCrLf _
                            & "[Shear_Test_Date] DATETIME," & vbCrLf _
                            & "[Shear_Effective_Angle] DOUBLE," & vbCrLf _
                            & "[Shear_Effective_Cohesion] DOUBLE," & vbCrLf _
                            & "[Direct_Shear_Area] DOUBLE," & vbCrLf _
                            & "[Direct_Shear_Specimen_Height] DOUBLE," & vbCrLf _
                            & "[Shear_Parameter] DOUBLE," & vbCrLf _
                            & "[Shear_Predicted] BOOLEAN NOT NULL DEFAULT FALSE," & vbCrLf _
                            & "[Shear_Error] DOUBLE," & vbCrLf _
                            & "[Shear_Unsat_Error] DOUBLE," & vbCrLf _
                            & "[Shear_Water_Content_Before] DOUBLE," & vbCrLf _
                            & "[Shear_Water_Content_After] DOUBLE," & vbCrLf _
                            & "[Shear_Dry_Density] DOUBLE," & vbCrLf _
                            & "[Ultimate_Shear] DOUBLE DEFAULT 0," & vbCrLf _
                            & "[Residual_Shear] DOUBLE DEFAULT 0 " & vbCrLf _
                            & ");"
                ' The triggers follow only a fresh CREATE. Shear_Test_Method and Shear_Predicted
                ' are NOT NULL with defaults, so an insert giving only SoilGUID is accepted.
                If SQLite.DBModify(strSql, True) Then
                    ' SV5_Shear_Box drives the DirectShear flag.
                    strSql = "CREATE TRIGGER [INST_ShearBox_FLAG]" & vbCrLf _
                        & "AFTER INSERT" & vbCrLf _
                        & "ON [SV5_Shear_Box]" & vbCrLf _
                        & "BEGIN" & vbCrLf _
                        & "UPDATE SV5_SoilSampleInfo SET DirectShear = -1 WHERE Soil_GUID = new.SoilGUID;" & vbCrLf _
                        & "END"
                    ' A failure adds its message; the delete trigger is still attempted.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_ShearBox_FLAG ")
                    ' Clears DirectShear on delete; readings in SV5_Shear_Box_Experimental are
                    ' left.
                    strSql = "CREATE TRIGGER [DEL_ShearBox_FLAG]" & vbCrLf _
                        & "AFTER DELETE" & vbCrLf _
                        & "ON [SV5_Shear_Box]" & vbCrLf _
                        & "BEGIN" & vbCrLf _
                        & "UPDATE SV5_SoilSampleInfo SET DirectShear = 0 WHERE Soil_GUID = old.SoilGUID;" & vbCrLf _
                        & "END"
                    ' A failure leaves the flag set on insert but not cleared on delete.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_ShearBox_FLAG ")
                Else
                    ' The CREATE failed, so the next call retries the table and both triggers.
                    ErrorMsg.Add("Error:  Table SV5_Shear_Box")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Shear_Triaxial") = False Then
                ' Triaxial_Test_Method is NOT NULL with no default, unlike the other test tables,
                ' so every insert must supply it or it is rejected.
                strSql = "CREATE TABLE [SV5_Shear_Triaxial](" & vbCrLf _
                        & "[SoilGUID] GUID PRIMARY KEY, " & vbCrLf _
                        & "[Soil_Id] CHAR(50), " & vbCrLf _
                        & "[Triaxial_Test_Method] VARCHAR(100) NOT NULL," & vbCrLf _
                        & "[Triaxial_Technician] VARCHAR(50)," & vbCrLf _
                        & "[Triaxial_Lab_Notes] TEXT," & vbCrLf _
                        & "[Triaxial_Test_Date] DATETIME," & vbCrLf _
                        & "[Triaxial_Specimen_Height] DOUBLE," & vbCrLf _
                        & "[Triaxial_Specimen_Diameter] DOUBLE," & vbCrLf _
                        & "[Triaxial_Effective_Angle] DOUBLE," & vbCrLf _
                        & "[Triaxial_Effective_Cohesion] DOUBLE," & vbCrLf _
                        & "[Triaxial_Failure_Mode] VARCHAR(50)," & vbCrLf _
                        & "[Triaxial_Error] DOUBLE," & vbCrLf _
                        & "[Triaxial_Unsat_Error] DOUBLE," & vbCrLf _
                        & "[Triaxial_Water_Content_Before] DOUBLE," & vbCrLf _
                        & "[Triaxial_Water_Content_After] DOUBLE," & vbCrLf _
                        & "[Triaxial_Dry_Density] DOUBLE," & vbCrLf _
                        & "[Shear_Parameter] DOUBLE " & vbCrLf _
                        & ");"
                ' The triggers follow only a fresh CREATE. An insert rejected for lacking
                ' Triaxial_Test_Method never reaches the insert trigger, so the ShearTriaxial flag
                ' is not set for it.
                If SQLite.DBModify(strSql, True) Then
                    ' SV5_Shear_Triaxial drives the ShearTriaxial flag.
                    strSql = "CREATE TRIGGER [INST_Triaxial_FLAG]" & vbCrLf _
                        & "AFTER INSERT" & vbCrLf _
                        & "ON [SV5_Shear_Triaxial]" & vbCrLf _
                        & "BEGIN" & vbCrLf _
                        & "UPDATE SV5_SoilSampleInfo SET ShearTriaxial = -1 WHERE Soil_GUID = new.SoilGUID;" & vbCrLf _
                        & "END"
                    ' A failure adds its message; the delete trigger is still attempted.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger INST_Triaxial_FLAG ")
                    ' Clears ShearTriaxial on delete; readings in SV5_Shear_Triaxial_Experimental
                    ' are left.
                    strSql = "CREATE TRIGGER [DEL_Triaxial_FLAG]" & vbCrLf _
                        & "AFTER DELETE" & vbCrLf _
                        & "ON [SV5_Shear_Triaxial]" & vbCrLf _
                        & "BEGIN" & vbCrLf _
                        & "UPDATE SV5_SoilSampleInfo SET ShearTriaxial = 0 WHERE Soil_GUID = old.SoilGUID;" & vbCrLf _
                        & "END"
                    ' A failure leaves only the insert trigger on this table.
                    If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Trigger DEL_Triaxial_FLAG ")
                Else
                    ' The CREATE failed, so the next call retries the table and both triggers.
                    ErrorMsg.Add("Error:  Table SV5_Shear_Triaxial")
                End If
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Shear_Box_Experimental") = False Then
                ' Each row is one reading; Shear_Box_Specimen_ID groups several readings into a
                ' specimen within a soil. The stresses and pore pressures are required on every
                ' row.
                strSql = "CREATE TABLE [SV5_Shear_Box_Experimental](" & vbCrLf _
                        & "[SoilGUID] GUID, " & vbCrLf _
                        & "[Soil_Id] CHAR(50), " & vbCrLf _
                        & "[Shear_Box_Specimen_ID] VARCHAR(20) NOT NULL," & vbCrLf _
                        & "[Normal_Stress] DOUBLE NOT NULL," & vbCrLf _
                        & "[Shear_Stress] DOUBLE NOT NULL," & vbCrLf _
                        & "[Pore_Air_Pressure] DOUBLE NOT NULL," & vbCrLf _
                        & "[Pore_Water_Pressure] DOUBLE NOT NULL," & vbCrLf _
                        & "[Shear_Void_Ratio] DOUBLE," & vbCrLf _
                        & "[Shear_Displacement] DOUBLE," & vbCrLf _
                        & "[Vertical_Displacement] DOUBLE" & vbCrLf _
                        & ");"
                ' A failure adds one message; no trigger ties these readings to the DirectShear
                ' flag.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_Shear_Box_Experimental")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Shear_Triaxial_Experimental") = False Then
                ' As with the shear box readings, the specimen ID groups rows within a soil, and
                ' both principal stresses and both pore pressures are required.
                strSql = "CREATE TABLE [SV5_Shear_Triaxial_Experimental](" & vbCrLf _
                        & "[SoilGUID] GUID, " & vbCrLf _
                        & "[Soil_Id] CHAR(50), " & vbCrLf _
                        & "[Triaxial_Specimen_ID] VARCHAR(20) NOT NULL," & vbCrLf _
                        & "[Sigma_1] DOUBLE NOT NULL," & vbCrLf _
                        & "[Sigma_3] DOUBLE NOT NULL," & vbCrLf _
                        & "[Pore_Air_Pressure] DOUBLE NOT NULL," & vbCrLf _
                        & "[Pore_Water_Pressure] DOUBLE NOT NULL," & vbCrLf _
                        & "[Triaxial_Void_Ratio] DOUBLE" & vbCrLf _
                        & ");"
                ' A failure adds one message; the ShearTriaxial flag depends only on
                ' SV5_Shear_Triaxial.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_Shear_Triaxial_Experimental")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_Shear_Strength") = False Then
                ' One row per soil with parameters for each strength method. No trigger is
                ' created, so this table sets no flag on the sample row.
                strSql = "CREATE TABLE [SV5_Shear_Strength] (" & vbCrLf _
                        & "SoilGUID GUID PRIMARY KEY," & vbCrLf _
                        & "Soil_Id CHAR (50)," & vbCrLf _
                        & "Shear_Strength_Method INTEGER NOT NULL DEFAULT 0," & vbCrLf _
                        & "HB_UCS DOUBLE," & vbCrLf _
                        & "HB_mb DOUBLE," & vbCrLf _
                        & "HB_s DOUBLE," & vbCrLf _
                        & "HB_mr DOUBLE," & vbCrLf _
                        & "HB_sr DOUBLE," & vbCrLf _
                        & "HB_mi DOUBLE," & vbCrLf _
                        & "HB_GSI DOUBLE," & vbCrLf _
                        & "HB_D DOUBLE," & vbCrLf _
                        & "HBG_UCS DOUBLE," & vbCrLf _
                        & "HBG_mb DOUBLE," & vbCrLf _
                        & "HBG_a DOUBLE," & vbCrLf _
                        & "HBG_s DOUBLE," & vbCrLf _
                        & "HBG_mr DOUBLE," & vbCrLf _
                        & "HBG_ar DOUBLE," & vbCrLf _
                        & "HBG_sr DOUBLE," & vbCrLf _
                        & "HBG_mi DOUBLE," & vbCrLf _
                        & "HBG_GSI DOUBLE," & vbCrLf _
                        & "HBG_D DOUBLE," & vbCrLf _
                        & "HBG_md DOUBLE," & vbCrLf _
                        & "BB_phir DOUBLE," & vbCrLf _
                        & "BB_JRC DOUBLE," & vbCrLf _
                        & "BB_JCS DOUBLE," & vbCrLf _
                        & "MC_c DOUBLE," & vbCrLf _
                        & "MC_Phai DOUBLE, " & vbCrLf _
                        & "PC1_c DOUBLE," & vbCrLf _
                        & "PC1_a DOUBLE," & vbCrLf _
                        & "PC1_b DOUBLE," & vbCrLf _
                        & "PC2_c DOUBLE," & vbCrLf _
                        & "PC2_a DOUBLE," & vbCrLf _
                        & "PC2_b DOUBLE," & vbCrLf _
                        & "PC2_d DOUBLE" & vbCrLf _
                        & ");"
                ' The column names here are unbracketed. None of them is an SQL keyword, unlike
                ' [add] in SV5_Diffusion, so the statement parses without brackets.
                If SQLite.DBModify(strSql, True) = False Then ErrorMsg.Add("Error:  Table SV5_Shear_Strength")
            End If
            '-----------------------------------------------------------------------------------------------------
            If tblList.Contains("SV5_View_SoilInfo") = False Then
                ' This is an inner join on Project_GUID, so a sample whose Project_GUID matches no
                ' project does not appear in the view. Both tables contribute a Project_GUID
                ' column, so the view has two columns with that name.
                strSql = "CREATE VIEW [SV5_View_SoilInfo] AS SELECT * From SV5_SoilSampleInfo s, SV5_Projects p WHERE s.Project_GUID =  p.Project_GUID ORDER BY p.Project_ID, s.SoilName;"
                ' The view name is in tblList because the first query lists views as well as
                ' tables; without that, this CREATE would run again and fail on every call.
                If SQLite.DBModify(strSql) = False Then ErrorMsg.Add("Error:  Table SV5_View_SoilInfo")
            End If
            '-----------------------------------------------------------------------------------------------------
            If ErrorMsg.Count > 0 Then Return False

            ' A new file also passes through PatchExistingDatabase. Several columns and tables
            ' exist only there: LargeVolumeChange, the Linear_SWCC_* columns, Project_Folder, the
            ' AASHTO columns and texture rows, SV5_GIS, SV5_CITIES, Distribution, MaterialHASH and
            ' the F2P_* columns of SV5_Permeability. So a complete schema is always the CREATE
            ' statements above plus this patch. A column added only to a CREATE statement never
            ' reaches older files; a column added only to the patch reaches both.
            ' PatchExistingDatabase closes SQLite on every path, so the object must not be used
            ' after this call.
            Return PatchExistingDatabase(SQLite)
        Catch ex As Exception
            ' The exception message is not added to ErrorMsg, so the caller can get False with an
            ' empty list.
            If SQLite IsNot Nothing Then SQLite.Close()
        End Try
        ' Reached only after an exception; every normal path returns from inside the Try.
        Return False
    End Function
    ''' <summary>
    ''' Brings an existing file up to the current columns and reference rows, one guarded step at a
    ''' time, and stops running steps after the first failure. Returns True only if every step that
    ''' ran succeeded. It closes SQLite before returning, whether it succeeds, fails or throws.
    ''' </summary>
    Public Shared Function PatchExistingDatabase(SQLite As SQLiteDBFunctions) As Boolean
        ' Any exception from a probe or an ALTER skips all remaining steps and goes to the Catch,
        ' which closes the connection and returns False.
        Try
            ' Starts True, so a file that needs no changes returns True. It can only turn False,
            ' because each update is Result And the outcome of the step.
            Dim Result As Boolean = True
            ' Each step probes the stored CREATE text in sqlite_master with LIKE. "%" spans any
            ' text, "_" matches any single character, and the match ignores ASCII case. Any
            ' occurrence of the name anywhere in that text counts, including inside another column
            ' name or a default value. ALTER TABLE ADD COLUMN rewrites that stored text in SQLite,
            ' so a column added here is found on the next run and the step is not repeated.
            Dim SQLStr As String = "SELECT count(*) FROM sqlite_master WHERE name = 'SV5_SWCC' AND sql like('%F2P_Source%');"
            ' One list is reused by every step. Each step clears it before adding its statements,
            ' so statements from an earlier step are never run twice.
            Dim strAlterTable As New List(Of String)
            ' The count is 1 when the stored CREATE of SV5_SWCC contains the probe text. It is 0
            ' when the text is absent or when SV5_SWCC is missing, so a missing table looks like a
            ' missing column; its ALTERs then fail and set Result to False.
            Dim dt As DataTable = SQLite.DBSelectWithDataTable(SQLStr)
            ' Only the first column of each group is probed, so a group is treated as wholly
            ' present or wholly absent. If the count query returns Nothing or no rows, the step is
            ' skipped silently and Result is left unchanged.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0).Item(0)) = 0 Then
                ' The list is still empty on this first use; clearing it keeps every step in the
                ' same shape.
                strAlterTable.Clear()
                ' SQLite only accepts ADD COLUMN with NOT NULL when a non-NULL DEFAULT is given,
                ' so each NOT NULL column added in this method carries one. Existing rows read
                ' back the default, for example 9 for F2P_Source.
                strAlterTable.Add("ALTER TABLE SV5_SWCC ADD F2P_Source INTEGER NOT NULL DEFAULT 9;")
                ' The other five F2P columns are nullable, so existing SV5_SWCC rows read null for
                ' them while F2P_Source reads 9.
                strAlterTable.Add("ALTER TABLE SV5_SWCC ADD F2P_SatSuction  DOUBLE;")
                strAlterTable.Add("ALTER TABLE SV5_SWCC ADD F2P_AEVSaturation  DOUBLE;")
                strAlterTable.Add("ALTER TABLE SV5_SWCC ADD F2P_AEV DOUBLE;")
                strAlterTable.Add("ALTER TABLE SV5_SWCC ADD F2P_ResidualSat DOUBLE;")
                strAlterTable.Add("ALTER TABLE SV5_SWCC ADD F2P_ResidualSuction DOUBLE;")
                For Each str As String In strAlterTable
                    ' VB's And is not short-circuit: every ALTER in the list is still run after an
                    ' earlier one fails, and Result only records that at least one failed. Once
                    ' Result is False, every later step below is skipped for this run.
                    Result = Result And SQLite.DBModify(str, True)
                Next
            End If
            '------------------------------------------------------------------------------------------------------------------------------------------------------
            If Result Then
                ' F2P_Slope is never declared in the SV5_Permeability CREATE, so this step runs
                ' for every new file as well as for old ones.
                SQLStr = "SELECT count(*) FROM sqlite_master WHERE name = 'SV5_Permeability' AND sql like('%F2P_Slope%');"
                ' Runs only if every earlier step succeeded. The count is 0 whenever the stored
                ' CREATE lacks F2P_Slope, which includes every new file on its first patch.
                dt = SQLite.DBSelectWithDataTable(SQLStr)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0).Item(0)) = 0 Then
                    strAlterTable.Clear()
                    strAlterTable.Add("ALTER TABLE SV5_Permeability ADD F2P_Slope DOUBLE;")
                    strAlterTable.Add("ALTER TABLE SV5_Permeability ADD F2P_Kmin  DOUBLE;")
                    ' The only NOT NULL column of this group. Existing rows read F2P_ApplyKmin as
                    ' 0, while F2P_Slope and F2P_Kmin read null.
                    strAlterTable.Add("ALTER TABLE SV5_Permeability ADD F2P_ApplyKmin BOOLEAN NOT NULL DEFAULT 0;")
                    For Each str As String In strAlterTable
                        Result = Result And SQLite.DBModify(str, True)
                    Next
                End If
            End If
            '------------------------------------------------------------------------------------------------------------------------------------------------------
            If Result Then
                ' "Zapata" matches any of the three Zapata columns, so one existing Zapata column
                ' is enough to skip adding all three.
                SQLStr = "SELECT count(*) FROM sqlite_master WHERE name = 'SV5_SWCC' AND sql like('%Zapata%');"
                dt = SQLite.DBSelectWithDataTable(SQLStr)
                ' New files already declare all three columns, so only files made before them
                ' reach these ALTERs. Each ALTER still runs if an earlier one in the group fails.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0).Item(0)) = 0 Then
                    strAlterTable.Clear()
                    strAlterTable.Add("ALTER TABLE SV5_SWCC ADD [Zapata_Grainsize] INTEGER NOT NULL DEFAULT 0;")
                    strAlterTable.Add("ALTER TABLE SV5_SWCC ADD [Zapata_wPI] VARCHAR(20) NOT NULL DEFAULT '0.1';")
                    strAlterTable.Add("ALTER TABLE SV5_SWCC ADD [Zapata_D60] VARCHAR(20) NOT NULL DEFAULT '0.1';")
                    For Each str As String In strAlterTable
                        Result = Result And SQLite.DBModify(str, True)
                    Next
                End If
            End If
            '------------------------------------------------------------------------------------------------------------------------------------------------------
            If Result Then
                ' Unlike the column probes, this checks only for a table name in sqlite_master; no
                ' sql text is matched.
                SQLStr = "SELECT count(*) FROM sqlite_master WHERE name = 'SV5_SampleLocations';"
                dt = SQLite.DBSelectWithDataTable(SQLStr)
                ' Unlike the other steps, this one fires when the table is present (count not
                ' zero). It drops SV5_SampleLocations and SV5_Stations and creates an empty
                ' SV5_Stations, so every station row and sample-location row in the file is lost;
                ' nothing is copied across.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0).Item(0)) <> 0 Then
                    strAlterTable.Clear()
                    ' If this DROP fails, the loop still runs the next two statements, because the
                    ' And in the loop does not stop it, and Result ends False.
                    strAlterTable.Add("DROP TABLE SV5_SampleLocations;")
                    ' If SV5_Stations is absent, this DROP fails but the CREATE after it succeeds,
                    ' leaving an empty table and Result False. If the table is present, both
                    ' succeed and Result stays True.
                    strAlterTable.Add("DROP TABLE SV5_Stations;")
                    ' This definition must stay identical to the SV5_Stations CREATE in
                    ' CreateSV5Tables; otherwise a patched file and a new file end up with
                    ' different station columns.
                    strAlterTable.Add("CREATE TABLE [SV5_Stations](   [Station_GUID] GUID PRIMARY KEY,  [Station_Id] VARCHAR(200),   [Station_X] DOUBLE,  [Station_Y] DOUBLE,  [Station_Elevation] DOUBLE,  [Station_TOC] DOUBLE,  [Station_Total_Depth] DOUBLE,  [Station_Type] INTEGER NOT NULL DEFAULT 0,  [Station_DepthToBedrock] DOUBLE,  [Station_pda_guide] VARCHAR(200),  [Station_user_stamp] DATETIME,  [Station_photo] TEXT,  [Station_purpose] VARCHAR(200),  [Station_location_name] VARCHAR(200),  [Station_location_description] VARCHAR(200),  [Station_well_owner] VARCHAR(200),  [Station_Address] VARCHAR(200),  [Station_city] VARCHAR(200),  [Station_Country] VARCHAR(100),  [Station_province] VARCHAR(100),  [Station_zip] VARCHAR(50),  [Station_Installation_Date] DATETIME,  [Station_status] VARCHAR(50)  );")
                    For Each str As String In strAlterTable
                        Result = Result And SQLite.DBModify(str, True)
                    Next
                End If
            End If
            '------------------------------------------------------------------------------------------------------------------------------------------------------
            If Result Then
                ' LargeVolumeChange is not in the SV5_SWCC CREATE, so new files get it here.
                SQLStr = "SELECT count(*) FROM sqlite_master WHERE name = 'SV5_SWCC' AND sql like('%LargeVolumeChange%');"
                dt = SQLite.DBSelectWithDataTable(SQLStr)
                ' Every file that reaches this step for the first time gets the column, and its
                ' existing rows read 0.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0).Item(0)) = 0 Then
                    strAlterTable.Clear()
                    strAlterTable.Add("ALTER TABLE SV5_SWCC ADD [LargeVolumeChange] INTEGER NOT NULL DEFAULT 0;")
                    For Each str As String In strAlterTable
                        Result = Result And SQLite.DBModify(str, True)
                    Next
                End If
            End If
            '------------------------------------------------------------------------------------------------------------------------------------------------------
            If Result Then
                ' The Linear_SWCC_* columns are likewise added here for every file. Only
                ' Linear_SWCC_Fit is NOT NULL, with default 0.
                SQLStr = "SELECT count(*) FROM sqlite_master WHERE name = 'SV5_SWCC' AND sql like('%Linear_SWCC_Fit%');"
                ' LIKE treats each underscore in Linear_SWCC_Fit as a wildcard for one character.
                ' Any text that has these letters in these places, with any character where an
                ' underscore stands, also counts as present.
                dt = SQLite.DBSelectWithDataTable(SQLStr)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0).Item(0)) = 0 Then
                    strAlterTable.Clear()
                    strAlterTable.Add("ALTER TABLE SV5_SWCC ADD [Linear_SWCC_Fit] INTEGER NOT NULL DEFAULT 0;")
                    ' Linear_SWCC_Source and the three DOUBLE columns are nullable, so existing
                    ' rows read null for them.
                    strAlterTable.Add("ALTER TABLE SV5_SWCC ADD [Linear_SWCC_Source] INTEGER ;")
                    strAlterTable.Add("ALTER TABLE SV5_SWCC ADD [Linear_SWCC_Error] DOUBLE;")
                    strAlterTable.Add("ALTER TABLE SV5_SWCC ADD [Linear_SWCC_AEV] DOUBLE;")
                    strAlterTable.Add("ALTER TABLE SV5_SWCC ADD [Linear_SWCC_Slope] DOUBLE;")
                    For Each str As String In strAlterTable
                        Result = Result And SQLite.DBModify(str, True)
                    Next
                End If
            End If
            '------------------------------------------------------------------------------------------------------------------------------------------------------
            If Result Then
                ' Project_Folder is added as nullable TEXT, so existing projects read back null.
                SQLStr = "SELECT count(*) FROM sqlite_master WHERE name = 'SV5_Projects' AND sql like('%Project_Folder%');"
                ' Probes SV5_Projects. The count is 0 on a new file, because the CREATE in
                ' CreateSV5Tables never declares Project_Folder.
                dt = SQLite.DBSelectWithDataTable(SQLStr)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0).Item(0)) = 0 Then
                    strAlterTable.Clear()
                    strAlterTable.Add("ALTER TABLE SV5_Projects ADD [Project_Folder] TEXT ;")
                    For Each str As String In strAlterTable
                        Result = Result And SQLite.DBModify(str, True)
                    Next
                End If
            End If
            '------------------------------------------------------------------------------------------------------------------------------------------------------
            If Result Then
                ' The pattern matches any text containing AASHTO in this table's CREATE statement,
                ' so one existing AASHTO column hides the rest.
                SQLStr = "SELECT count(*) FROM sqlite_master WHERE name = 'SV5_GrainsizeDistribution' AND sql like('%AASHTO%');"
                dt = SQLite.DBSelectWithDataTable(SQLStr)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0).Item(0)) = 0 Then
                    strAlterTable.Clear()
                    ' All four AASHTO percentages are nullable, so existing rows read null until
                    ' something writes them.
                    strAlterTable.Add("ALTER TABLE SV5_GrainsizeDistribution ADD [AASHTO_Percent_Clay] DOUBLE ;")
                    strAlterTable.Add("ALTER TABLE SV5_GrainsizeDistribution ADD [AASHTO_Percent_Silt] DOUBLE ;")
                    strAlterTable.Add("ALTER TABLE SV5_GrainsizeDistribution ADD [AASHTO_Percent_Sand] DOUBLE ;")
                    strAlterTable.Add("ALTER TABLE SV5_GrainsizeDistribution ADD [AASHTO_Percent_Coarse] DOUBLE ;")
                    For Each str As String In strAlterTable
                        Result = Result And SQLite.DBModify(str, True)
                    Next
                End If
            End If
            '------------------------------------------------------------------------------------------------------------------------------------------------------
            If Result Then
                ' As above, the four AASHTO classification columns are treated as one group.
                SQLStr = "SELECT count(*) FROM sqlite_master WHERE name = 'SV5_Classification' AND sql like('%AASHTO%');"
                dt = SQLite.DBSelectWithDataTable(SQLStr)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0).Item(0)) = 0 Then
                    strAlterTable.Clear()
                    ' Four nullable columns; existing classification rows read null for each.
                    strAlterTable.Add("ALTER TABLE SV5_Classification ADD [AASHTO_Texture] VARCHAR (200) ;")
                    strAlterTable.Add("ALTER TABLE SV5_Classification ADD [AASHTO_Classified] BOOLEAN ;")
                    strAlterTable.Add("ALTER TABLE SV5_Classification ADD [AASHTO_SoilGroup] VARCHAR(50) ;")
                    strAlterTable.Add("ALTER TABLE SV5_Classification ADD [AASHTO_GroupIndex] INTEGER ;")
                    For Each str As String In strAlterTable
                        Result = Result And SQLite.DBModify(str, True)
                    Next
                End If
            End If
            '------------------------------------------------------------------------------------------------------------------------------------------------------
            If Result Then
                ' This step checks table contents, not schema. A-2-6 is the marker row for the
                ' full AASHTO set. If it is missing, every AASHTO row is removed first and all 15
                ' are inserted again, so a partial set left by an earlier failed run is replaced
                ' rather than duplicated.
                SQLStr = "SELECT count(*) FROM [SV5_Textures] WHERE system = 'AASHTO' AND Abbreviation = 'A-2-6'; "
                ' Looks for one specific row, A-2-6 under System 'AASHTO'. System and Abbreviation
                ' have TEXT affinity, and '=' compares them with the default case-sensitive
                ' collation, so only that exact spelling counts.
                dt = SQLite.DBSelectWithDataTable(SQLStr)
                ' A count above 0 means the marker row is present, and the whole AASHTO step is
                ' skipped without checking the other 14 rows.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0).Item(0)) = 0 Then
                    ' The reinsert runs only if this delete succeeds. If the delete fails, nothing
                    ' is inserted, and since the If has no Else, Result stays unchanged.
                    SQLStr = "DELETE FROM [SV5_Textures] WHERE system = 'AASHTO';"
                    If SQLite.DBModify(SQLStr, True) Then
                        strAlterTable.Clear()
                        ' These inserts give Texture_ID only. Because Texture_ID is the rowid, ids
                        ' 160 to 174 must not already be used by USDA or USCS rows, which occupy 6
                        ' to 37 and 61 to 159. A clash makes that insert fail and sets Result to
                        ' False.
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (160,'AASHTO','Stone fragments, gravel and sand','A-1a');")
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (161,'AASHTO','Stone fragments, gravel and sand','A-1b');")
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (162,'AASHTO','Fine sand','A-3');")
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (163,'AASHTO','Sand','A-3a');")
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (164,'AASHTO','Silty or clayey gravel and sand','A-2-4');")
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (165,'AASHTO','Silty or clayey gravel and sand','A-2-5');")
                        ' This is the marker row that the probe looks for. Once it is stored,
                        ' later runs count 1 and skip the step.
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (166,'AASHTO','Silty or clayey gravel and sand','A-2-6');")
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (167,'AASHTO','Silty or clayey gravel and sand','A-2-7');")
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (168,'AASHTO','Silty soils','A-4a');")
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (169,'AASHTO','Silty soils','A-4b');")
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (170,'AASHTO','Silty soils','A-5');")
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (171,'AASHTO','Clayey soils','A-6a');")
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (172,'AASHTO','Clayey soils','A-6b');")
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (173,'AASHTO','Clayey soils','A-7-5');")
                        strAlterTable.Add("INSERT INTO [SV5_Textures] ([Texture_ID],[System],[Texture],[Abbreviation]) VALUES (174,'AASHTO','Clayey soils','A-7-6');")
                        ' Each insert is attempted even after an earlier one fails. A single
                        ' failure leaves Result False, so every later step is skipped in this run.
                        For Each str As String In strAlterTable
                            Result = Result And SQLite.DBModify(str, True)
                        Next
                    End If
                End If
            End If
            '------------------------------------------------------------------------------------------------------------------------------------------------------
            If Result Then
                ' SV5_GIS has one row per soil, keyed by SoilGUID. It is created here, not among
                ' the tables in CreateSV5Tables.
                SQLStr = "SELECT count(*) FROM sqlite_master WHERE name = 'SV5_GIS';"
                ' Probes by name only. No trigger is created for SV5_GIS, so storing a soil's GIS
                ' row does not set the GISLocation flag in SV5_SoilSampleInfo.
                dt = SQLite.DBSelectWithDataTable(SQLStr)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0).Item(0)) = 0 Then
                    strAlterTable.Clear()
                    ' MapUnit is the only NOT NULL column and defaults to 0; every other column
                    ' may be null.
                    strAlterTable.Add("CREATE TABLE [SV5_GIS] (  [SoilGUID] GUID PRIMARY KEY,  [Soil_Id] CHAR(50),  " _
                                       & "[MapUnit] INTEGER NOT NULL DEFAULT 0, [Longitude] DOUBLE, [Latitude] DOUBLE, " _
                                       & "[Country] VARCHAR(100), [States] VARCHAR(100), [City] VARCHAR(200), [Other] VARCHAR(200), [Memo] VARCHAR(200) );  ")
                    For Each str As String In strAlterTable
                        Result = Result And SQLite.DBModify(str, True)
                    Next
                End If
            End If
            '------------------------------------------------------------------------------------------------------------------------------------------------------
            If Result Then
                ' SV5_CITIES has no key, so the same city can be stored more than once.
                SQLStr = "SELECT count(*) FROM sqlite_master WHERE name = 'SV5_CITIES';"
                dt = SQLite.DBSelectWithDataTable(SQLStr)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0).Item(0)) = 0 Then
                    strAlterTable.Clear()
                    ' Seven columns, none NOT NULL and none a key. The table starts empty, since
                    ' no rows are inserted here.
                    strAlterTable.Add(" CREATE TABLE [SV5_CITIES] (  " _
                                      & " [City] VARCHAR(200),  " _
                                      & " [County] VARCHAR(100),  " _
                                      & " [States] VARCHAR(100),  " _
                                      & " [States_id] VARCHAR(25),  " _
                                      & " [Country] VARCHAR(100),  " _
                                      & " [Longitude] DOUBLE,  " _
                                      & " [Latitude] DOUBLE  " _
                                      & " );   ")
                    For Each str As String In strAlterTable
                        Result = Result And SQLite.DBModify(str, True)
                    Next
                End If
            End If
            '------------------------------------------------------------------------------------------------------------------------------------------------------
            If Result Then
                ' The new Distribution flag defaults to 0 on every existing sample row, and no
                ' trigger in this file sets it.
                SQLStr = "SELECT count(*) FROM sqlite_master WHERE name = 'SV5_SoilSampleInfo' AND sql like('%Distribution%');"
                ' LIKE ignores ASCII case, so any text in the stored CREATE that contains
                ' distribution in any case, such as a column name or a default value, counts as
                ' present.
                dt = SQLite.DBSelectWithDataTable(SQLStr)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0).Item(0)) = 0 Then
                    strAlterTable.Clear()
                    strAlterTable.Add("ALTER TABLE SV5_SoilSampleInfo ADD [Distribution] BOOLEAN NOT NULL DEFAULT 0;")
                    For Each str As String In strAlterTable
                        Result = Result And SQLite.DBModify(str, True)
                    Next
                End If
            End If
            '------------------------------------------------------------------------------------------------------------------------------------------------------
            If Result Then
                ' MaterialHASH is nullable, so existing rows read back null until something writes
                ' it.
                SQLStr = "SELECT count(*) FROM sqlite_master WHERE name = 'SV5_SoilSampleInfo' AND sql like('%MaterialHASH%');"
                dt = SQLite.DBSelectWithDataTable(SQLStr)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0).Item(0)) = 0 Then
                    strAlterTable.Clear()
                    ' The last step, so it runs only if every earlier step kept Result True.
                    strAlterTable.Add("ALTER TABLE SV5_SoilSampleInfo ADD [MaterialHASH] VARCHAR(200);")
                    For Each str As String In strAlterTable
                        Result = Result And SQLite.DBModify(str, True)
                    Next
                End If
            End If

            ' The connection is closed here on success as well as failure, so the caller's SQLite
            ' object is finished once this method returns.
            SQLite.Close()
            ' True means that every step that ran succeeded, or that no step was needed.
            Return Result
        Catch ex As Exception
            ' The exception is not recorded anywhere; the caller only sees False.
            If SQLite IsNot Nothing Then SQLite.Close()
            ' Reached when any probe or statement throws; the remaining steps are not attempted in
            ' this run.
            Return False
        End Try
    End Function

#End Region
End Class
End Namespace
