Imports System.Data.SQLite


Imports SYMENIA.SYMENIAUtilities
Imports NLog

Namespace RenleLor5
    Partial Public Class SQLprovider
        ''' <summary>
        ''' Reads the stored schema version from the first row of SV5_Config. LIMIT 1 keeps the
        ''' result to a single value even if the table holds several rows. updateDatabaseVersion
        ''' writes the same column.
        ''' </summary>
        Public Shared Function getDatabaseVersion() As String
            Return "SELECT DB_Version FROM SV5_Config LIMIT 1 ;"
        End Function

        ''' <summary>
        ''' Makes a value fit between single quotes in a SQL literal by doubling each quote, so it's
        ''' becomes it''s. Nothing passes through as Nothing, which VB concatenation then renders as
        ''' empty text, giving ''. Only quotes are changed, so % and _ in a value still act as
        ''' wildcards wherever a caller places it inside LIKE.
        ''' </summary>
        Private Shared Function SqlText(value As String) As String
            If value Is Nothing Then Return Nothing
            Return value.Replace("'", "''")
        End Function

        ''' <summary>
        ''' The UPDATE has no WHERE clause, so every row in SV5_Config gets the new DB_Version. With
        ''' a single config row, this is the value getDatabaseVersion reads back.
        ''' </summary>
        Public Shared Function updateDatabaseVersion(Version As String) As String
            Return "UPDATE SV5_Config SET DB_Version = '" & SqlText(Version) & "';"
        End Function

        ''' <summary>
        ''' Builds a count of samples that already use a SoilID, so a non-zero result marks the name
        ''' as taken. The count covers one project when a project GUID is given and all projects
        ''' otherwise.
        ''' </summary>
        Public Shared Function isMaterialIDDuplicated(pGUID As Guid, name As String) As String
            ' A blank or whitespace-only name yields an empty string instead of SQL, so callers
            ' must check for "" before executing. A Nothing name throws here, because Trim is
            ' called on it.
            If name.Trim() = "" Then Return ""
            Dim sql As String = ""
            ' Without a project GUID (Nothing or Guid.Empty), the query counts matches in every
            ' project. With one, it counts only rows whose Project_GUID equals the literal that
            ' ConvertGUIDToSql builds in non-cloud form.
            If pGUID = Nothing OrElse pGUID = Guid.Empty Then
                sql = "SELECT COUNT(*) FROM SV5_SoilSampleInfo WHERE SoilID = '" & SqlText(name) & "'; "
            Else
                sql = "SELECT COUNT(*) FROM SV5_SoilSampleInfo WHERE SoilID = '" & SqlText(name) & "' AND Project_GUID = " & Miscelllaneous.ConvertGUIDToSql(pGUID, False) & " ; "
            End If
            Return sql
        End Function
        ''' <summary>
        ''' Returns a row count rather than a flag: a result of 0 means SV5_CITIES has no rows. This
        ''' reads SV5_CITIES, while GetCities, GetStates and GetCityCooridnates read SV5_USCities.
        ''' </summary>
        Public Shared Function IsCityTableEmpty() As String
            Return "SELECT COUNT(*) FROM SV5_CITIES;"
        End Function
        ''' <summary>
        ''' Lists every city with its county and state id, sorted by state id and then city, so the
        ''' rows for one state come together.
        ''' </summary>
        Public Shared Function GetCities() As String
            Return "SELECT c.city,c.county_name,c.state_id FROM SV5_USCities c ORDER BY c.state_id ,c.city;"
        End Function
        ''' <summary>
        ''' DISTINCT collapses the per-city rows to one row per state name and id pair, sorted by
        ''' state id.
        ''' </summary>
        Public Shared Function GetStates() As String
            Return "SELECT DISTINCT c.state_name,c.state_id FROM SV5_USCities c ORDER BY c.state_id;"
        End Function
        ''' <summary>
        ''' Looks up one coordinate pair. Columns come back longitude first, then latitude, so a
        ''' caller reading by index finds lng at 0 and lat at 1.
        ''' </summary>
        Public Shared Function GetCityCooridnates(city As String, stateid As String) As String
            ' Both arguments must be non-empty. Nothing compares equal to "" in VB, so either
            ' argument missing makes the method return Nothing instead of SQL. LIMIT 1 picks a
            ' single row when a city name repeats within one state.
            If city <> "" AndAlso stateid <> "" Then
                Return "SELECT c.lng ,c.lat " _
                    & " FROM SV5_USCities c WHERE c.city = '" & SqlText(city) & "' AND c.state_id = '" & SqlText(stateid) & "' LIMIT 1;"
            Else
                Return Nothing
            End If

        End Function
        ''' <summary>
        ''' Chooses one of three queries by KeyWord. Each query returns two columns: a project id,
        ''' then a second value.
        ''' </summary>
        Public Shared Function getProjectList(KeyWord As String) As String
            Dim sql As String = ""
            ' Nothing is tested first because in VB Nothing = "" is also True. This branch lists
            ' only projects whose level is not 'PRO', with a constant 0 as the second column.
            If KeyWord Is Nothing Then
                sql = "select p.[Project_ID],0 " &
                " from sv5_projects p " &
                " where p.[Project_Level] <> 'PRO'" &
                " order by p.[Project_ID] ;"
            ElseIf KeyWord = "" Then
                ' An empty keyword lists every project with each of its soil ids. The left join
                ' keeps a project with no soil as one row with a NULL id, and a project with three
                ' soils yields three rows.
                sql = "select p.[Project_ID] , s.[ID] " &
                 " from sv5_projects p left join sv5_soilinfo s on p.[Project_ID] = s.[Soil_Project_ID]" &
                 " order by p.[Project_ID] ;"
            Else
                ' Any other keyword searches soil records, matching it as a substring of the
                ' project id, soil name or notes. Projects with no matching soil do not appear,
                ' and each match gives one row of project id and soil id.
                sql = "select s.[Soil_Project_ID], s.[ID] from sv5_soilinfo s " &
                                "where (s.[Soil_Project_ID] like '%" & SqlText(KeyWord) & "%' or s.[Soil_Name] like '%" & SqlText(KeyWord) & "%' or s.[Notes] like '%" & SqlText(KeyWord) & "%') " &
                                "order by s.[Soil_Project_ID] "
            End If
            Return sql
        End Function

        ''' <summary>
        ''' Lists enabled soils belonging to the given projects, newest first. Results are
        ''' optionally filtered by keyword and capped at 50 rows per selected project.
        ''' </summary>
        Public Shared Function getSoilRawData(KeyWord As String, StrProjects As String, SelectedProjectNum As Integer) As String
            Dim sql As String = ""
            ' The row cap scales with the number of selected projects: 3 gives LIMIT 150, and 0
            ' gives LIMIT 0, which returns no rows.
            Dim display = " LIMIT " & CStr(SelectedProjectNum * 50)
            ' StrProjects is inserted as raw SQL after its last character is cut off. It must
            ' therefore already be a quoted, comma-terminated list: 'P1','P2', becomes 'P1','P2'
            ' inside IN (...). An empty string makes Substring throw.
            If KeyWord Is Nothing OrElse KeyWord = "" Then
                ' Only this branch joins sv5_projects and returns Project_Level as a seventh
                ' column. The keyword branch returns six columns, so a caller reading by position
                ' must allow for both shapes.
                sql = "SELECT s.[ID] ,s.[Soil_Name],s.[Soil_Unit] ,s.[Soil_CreateDate] ,s.[Soil_EditDate], s.[Soil_Version], p.[Project_Level] " &
                "FROM sv5_soils s, sv5_soilinfo i,sv5_projects p WHERE s.[ID] =  i.[ID] AND i.[Soil_Project_ID] = p.[Project_ID] AND i.[Soil_Project_ID] in (" & StrProjects.Substring(0, StrProjects.Length - 1) & ") AND s.[Soil_Status] = 'ENABLE' ORDER BY s.[Soil_CreateDate] DESC " & display & ";"
            Else
                ' The keyword is a substring match on project id, soil name or notes in
                ' sv5_soilinfo. It is ANDed with the project list, so a match outside the listed
                ' projects is still excluded.
                sql = "SELECT s.[ID] ,s.[Soil_Name],s.[Soil_Unit] ,s.[Soil_CreateDate] ,s.[Soil_EditDate], s.[Soil_Version] FROM sv5_soils s, sv5_soilinfo i WHERE s.[ID] =  i.[ID] AND i.[Soil_Project_ID] in (" & StrProjects.Substring(0, StrProjects.Length - 1) & ") AND s.[Soil_Status] = 'ENABLE' " &
                 " AND (i.[Soil_Project_ID] like '%" & SqlText(KeyWord) & "%' or i.[Soil_Name] like '%" & SqlText(KeyWord) & "%' or i.[Notes] like '%" & SqlText(KeyWord) & "%') ORDER BY s.[Soil_CreateDate] DESC " & display & ";"
            End If
            Return sql

        End Function
        ''' <summary>
        ''' Creates the SV5_Soils row. The same index must also be passed to insertSoilInfo, because
        ''' getSoilRawData joins SV5_Soils to SV5_SoilInfo on ID; a soil with only one of the two
        ''' rows is not listed there.
        ''' </summary>
        Public Shared Function insertNewSoil(index As Integer, name As String, key As Integer, projectID As String, unitType As String) As String

            ' Create and edit timestamps both take the local current time as yyyy-MM-dd HH:mm:ss,
            ' which sorts correctly as text for the ORDER BY Soil_CreateDate in getSoilRawData.
            ' The name is trimmed before quoting, key goes to Serial_Num, and the running software
            ' version goes to Soil_Version.
            Return "INSERT INTO SV5_Soils (id,soil_name,soil_createDate,soil_editDate,soil_unit,Serial_Num, Soil_Version) " &
                                    "VALUES ( " & index & ",'" & SqlText(name.Trim()) & "','" & Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & "','" & Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & "','" & SqlText(unitType) & "', " & key & ",'" & GlobalSettings.SoftwareVersion & "') ;"

        End Function
        ''' <summary>
        ''' Re-points project folders after a move, matching OFolder as a case-insensitive prefix.
        ''' The replacement runs on the upper-cased value, so the stored folder ends up upper-case:
        ''' with OFolder C:\Data and TFolder D:\New, c:\data\p1 becomes D:\NEW\P1. replace() swaps
        ''' every occurrence of the old text, not only the leading one.
        ''' </summary>
        Public Shared Function UpdateProjectFolder(OFolder As String, TFolder As String) As String
            Return "UPDATE SV5_Projects SET Project_Folder = replace( UPPER(Project_Folder), '" & SqlText(OFolder.ToUpper()) & "', '" & SqlText(TFolder.ToUpper()) & "' ) WHERE UPPER(Project_Folder) LIKE '" & SqlText(OFolder.ToUpper()) & "%';"
        End Function
        ''' <summary>
        ''' Second of the paired soil inserts. It writes the sample name and owning project id under
        ''' the same id that insertNewSoil gives the SV5_Soils row.
        ''' </summary>
        Public Shared Function insertSoilInfo(index As Integer, name As String, key As Integer, projectID As String, unitType As String) As String
            Return "INSERT INTO SV5_SoilInfo (id,Soil_Name,Soil_Project_ID) VALUES (" & index & ",'" & SqlText(name) & "','" & SqlText(projectID) & "');"
        End Function

        ''' <summary>
        ''' Returns the id itself when a SV5_SoilInfo row exists for it and no rows otherwise, so a
        ''' caller can test whether an index is already in use.
        ''' </summary>
        Public Shared Function getSoilID(index As Integer) As String
            Return "SELECT id  FROM SV5_SoilInfo WHERE id = " & index & ";"
        End Function

        ''' <summary>
        ''' The statement names only SV5_Projects. Sample rows in SV5_SoilSampleInfo that refer to
        ''' the GUID are not deleted by it.
        ''' </summary>
        Public Shared Function DeleteOneProject(pGUID As System.Guid) As String
            Return "DELETE FROM SV5_Projects WHERE Project_GUID=" & Miscelllaneous.ConvertGUIDToSql(pGUID, False) & ";   "
        End Function

        ''' <summary>
        ''' Matches on the text Project_ID. If several projects share that id, more than one name
        ''' comes back.
        ''' </summary>
        Public Shared Function getProjectName(prjID As String) As String
            Return "SELECT Project_Name FROM SV5_Projects WHERE Project_ID = '" & SqlText(prjID) & "';"
        End Function
        ''' <summary>
        ''' Finds the project that owns a sample by joining through SV5_SoilSampleInfo. An unknown
        ''' sample GUID returns no rows.
        ''' </summary>
        Public Shared Function getOneProject(soilGUID As System.Guid) As String
            Return "SELECT p.[Project_GUID],p.[Project_ID],p.[Project_Name],p.[Start_Date] " & _
                "FROM SV5_Projects p, SV5_SoilSampleInfo s WHERE s.[Project_GUID] = p.[Project_GUID] AND s.[Soil_GUID] = " & Miscelllaneous.ConvertGUIDToSql(soilGUID, False) & ";"
        End Function
        ''' <summary>
        ''' Project ids only, sorted as text.
        ''' </summary>
        Public Shared Function getProjectIDList() As String
            Return "SELECT Project_ID FROM SV5_Projects order by Project_ID;"
        End Function
        ''' <summary>
        ''' Names with their authorization value, sorted by name, so a caller can show names and
        ''' mark authorized ones.
        ''' </summary>
        Public Shared Function getProjectNameList() As String
            Return "SELECT Project_Name, Project_Authorized FROM SV5_Projects order by Project_Name;"
        End Function
        ''' <summary>
        ''' provide project information for geo-tagged projects' use
        ''' </summary>
        ''' <param name="prjGUID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function SoilProjectInfo(prjGUID As System.Guid, IsCloud As Boolean) As String
            Dim strComd As String = ""
            strComd = "SELECT SV5_Projects.Project_GUID, SV5_Projects.Project_ID, SV5_Projects.Project_Folder, SV5_Projects.Project_Name, SV5_Projects.Project_Lead, SV5_Projects.Project_Level, SV5_Projects.Start_Date, SV5_Projects.Description, SV5_Projects.Notes, SV5_Projects.CompanyName, SV5_Projects.Address, SV5_Projects.City, SV5_Projects.Province, SV5_Projects.Country, SV5_Projects.Project_Authorized FROM SV5_Projects WHERE "
            ' In cloud mode the stored GUID column is lower-cased before the comparison. The same
            ' flag goes to ConvertGUIDToSql, so the literal is built in the matching form; the
            ' local branch compares the column as stored.
            If IsCloud Then
                strComd = strComd + "lower(SV5_Projects.Project_GUID) =" + Miscelllaneous.ConvertGUIDToSql(prjGUID, IsCloud) + ";"
            Else
                strComd = strComd + "SV5_Projects.Project_GUID =" + Miscelllaneous.ConvertGUIDToSql(prjGUID, IsCloud) + ";"
            End If

            Return strComd

        End Function

        ''' <summary>
        ''' this sql will return the project info which have no sample data in it
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetEmptyProjectInfo() As String
            ' Under SQL NOT IN rules, a NULL Project_GUID anywhere in the view's subquery makes
            ' the test never true, so no projects are returned.
            Return "SELECT * FROM SV5_PROJECTS p WHERE p.Project_GUID not in " &
                    "(SELECT DISTINCT v.Project_GUID FROM sv5_view_SoilInfo v);"
        End Function
        ''' <summary>
        ''' Returns each project that has at least one sample with Distribution = -1; the &amp; -1
        ''' &amp; puts the text -1 into the SQL. DISTINCT folds the one-row-per-sample join back to
        ''' one row per project, sorted by Project_Authorized descending and then Project_ID.
        ''' </summary>
        Public Shared Function GetDistributionProjects_SV5Cloud() As String
            Return "SELECT DISTINCT p.* FROM SV5_Projects p , SV5_SoilSampleInfo s " &
                "WHERE p.Project_GUID = s.Project_GUID AND s.Distribution = " & -1 & "  ORDER BY p.Project_Authorized DESC, p.Project_ID ;"
        End Function
        ''' <summary>
        ''' Builds either the full per-sample listing or a count of it. Both modes share the same
        ''' FROM, joins and WHERE, so the count equals the number of rows the listing would return
        ''' for the same condition.
        ''' </summary>
        Public Shared Function GetProjectAndSoilWithCondition_SV5Cloud(condition As String, OnlyCount As Boolean) As String
            Dim sqlStr As String = ""
            ' Count mode still gets the trailing ORDER BY, which SQLite accepts on an aggregate
            ' query returning one row.
            If OnlyCount Then
                sqlStr = "SELECT  COUNT(s.Soil_GUID)  " & vbCrLf
            Else
                sqlStr = "SELECT s.Project_GUID, s.SoilName,s.TextureStandard,c.USDA_Texture, c.USCS_Texture ,s.SampleDate, s.Soil_Unit, s.Soil_GUID, " _
                & " data.SWCC_Count,data.ksat_count,data.grainsize_count,data.Compression_Count,data.kVoid_Count,data.shrinkage_count, " & vbCrLf _
                 & "data.unfrozen_count, data.thermal_count, data.direct_count,data.triaxial_count,data.diffusion_count, g.USDA_Percent_Clay , g.USDA_Percent_Silt ,g.USDA_Percent_Sand ,g.USDA_Percent_Coarse ,g.USCS_Percent_Clay ,g.USCS_Percent_Silt , g.USCS_Percent_Sand ,g.USCS_Percent_Coarse, s.Permeability, c.AASHTO_SoilGroup, gi.MapUnit " & vbCrLf
            End If
            ' Each test-type count in the data subquery is a grouped count of that table's rows
            ' per SoilGUID, left-joined so a sample with no rows gets NULL rather than 0; a sample
            ' with three SV5_GrainsizeData rows shows Grainsize_Count 3. Tables such as SV5_SWCC
            ' or SV5_Permeability that hold several rows for one sample give one result row per
            ' match, and count mode counts those too. Projects are left-joined here, so samples
            ' without a project row remain.
            sqlStr = sqlStr & "FROM SV5_SoilSampleInfo s" & vbCrLf _
                     & "LEFT OUTER JOIN SV5_GIS gi ON s.Soil_GUID = gi.SoilGUID " & vbCrLf _
                     & "LEFT OUTER JOIN SV5_Projects pro ON pro.Project_GUID = s.Project_GUID " & vbCrLf _
                      & "LEFT OUTER JOIN SV5_GrainsizeDistribution g ON s.Soil_GUID = g.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN SV5_Classification c ON s.Soil_GUID = c.SoilGUID " & vbCrLf _
                  & "LEFT OUTER JOIN SV5_SWCC sw ON s.Soil_GUID =  sw.SoilGUID " & vbCrLf _
                 & "LEFT OUTER JOIN SV5_Permeability_k k ON s.Soil_GUID = k.SoilGUID " & vbCrLf _
                 & "LEFT OUTER JOIN SV5_Permeability p ON s.Soil_GUID = p.SoilGUID " & vbCrLf _
                 & "LEFT OUTER JOIN SV5_Compression co ON s.Soil_GUID = co.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN SV5_kVoid kv ON s.Soil_GUID = kv.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN " & vbCrLf _
                & "(select ss.Soil_GUID as 'Soil_GUID_1', a.SWCC_count,b.ksat_count, c.grainsize_count, d.Compression_Count, e.kVoid_Count, f.shrinkage_Count ," & vbCrLf _
                & " h.unfrozen_count, i.thermal_count, j.direct_count, k.triaxial_count,l.diffusion_count from SV5_SoilSampleInfo ss LEFT JOIN " & vbCrLf _
                & "(select st.SoilGUID as 'SoilGUID', count(st.SoilGUID) as 'SWCC_Count' from SV5_SWCC_Tempe st group by st.SoilGUID) a ON ss.Soil_GUID =  a.soilguid " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select ple.SoilGUID as 'SoilGUID', count(ple.SoilGUID) as 'Ksat_Count' from SV5_Permeability_Lab_Experimental ple group by ple.SoilGUID ) b " & vbCrLf _
                & "ON ss.Soil_GUID = b.SOILGUID " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select gd.SoilGUID as 'SoilGUID', count(gd.SoilGUID) as 'Grainsize_Count' from SV5_GrainsizeData gd group by gd.SoilGUID) c " & vbCrLf _
                & "ON ss.Soil_GUID = c.soilguid " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select oc.SoilGUID as 'SoilGUID', count(oc.SoilGUID) as 'Compression_Count' from SV5_Compression_Oedometer_Compression oc group by oc.SoilGUID) d " & vbCrLf _
                & "ON  ss.Soil_GUID =  d.soilguid " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select ke.SoilGUID as 'SoilGUID', count(ke.SoilGUID) as 'kVoid_Count' from SV5_kVoid_Experimental ke group by ke.SoilGUID) e " & vbCrLf _
                & "ON ss.Soil_GUID=e.soilguid " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select se.SoilGUID as 'SoilGUID', count(se.SoilGUID) as 'Shrinkage_Count' from SV5_Shrinkage_Experimental se group by se.SoilGUID)f ON ss.Soil_GUID = f.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select uwc.SoilGUID as 'SoilGUID', count(uwc.SoilGUID) as 'Unfrozen_Count' from SV5_UnfrozenWater_Cooling uwc group by uwc.SoilGUID) h ON ss.Soil_GUID = h.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select te.SoilGUID as 'SoilGUID', count(te.SoilGUID) as 'Thermal_Count' from SV5_Thermal_Experimental te group by te.SoilGUID)i ON ss.Soil_GUID = i.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select sbe.SoilGUID as 'SoilGUID', count(sbe.SoilGUID) as 'Direct_Count' from SV5_Shear_Box_Experimental sbe group by sbe.SoilGUID) j ON ss.Soil_GUID = j.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select ste.SoilGUID as 'SoilGUID', count(ste.SoilGUID) as 'Triaxial_Count' from SV5_Shear_Triaxial_Experimental ste group by ste.SoilGUID) k ON ss.Soil_GUID = k.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select de.SoilGUID as 'SoilGUID', count(de.SoilGUID) as 'Diffusion_Count' from SV5_Diffusion_Experimental de group by de.SoilGUID) l ON ss.Soil_GUID = l.soilguid " & vbCrLf _
                & ") data " & vbCrLf _
                & "on s.Soil_GUID = data.Soil_GUID_1 " & vbCrLf
            ' Disabled samples are excluded whatever condition the caller passes.
            sqlStr = sqlStr + " WHERE s.Soil_Status = 'ENABLE' "
            ' condition is raw SQL appended after AND and may use the aliases s, pro, gi, g, c,
            ' sw, k, p, co, kv and data. Nothing counts as empty under VB's <> "" test. Because
            ' AND binds tighter than OR, a condition containing OR needs its own parentheses, or
            ' rows outside the ENABLE filter will match.
            If condition <> "" Then
                sqlStr = sqlStr + " AND " + condition
            End If
            ' Sorted by project id, then by sample name.
            sqlStr = sqlStr + " ORDER BY pro.Project_ID ,s.Soilname ; "
            Return sqlStr
        End Function
        ''' <summary>
        ''' Unfiltered listing of all enabled samples with their project columns. Unlike the
        ''' overload, it sorts by project name rather than project id. Its inner join to
        ''' SV5_Projects drops samples with no matching project row.
        ''' </summary>
        Public Shared Function GetProjectAndSoil() As String
            Return "SELECT pro.*,s.Soil_GUID, s.SoilName,s.TextureStandard,c.USDA_Texture, c.USCS_Texture, c.AASHTO_SoilGroup, s.Permeability ," _
                & "s.SampleDate, s.Soil_Unit,s.Author ,data.* , g.USDA_Percent_Clay , g.USDA_Percent_Silt ,g.USDA_Percent_Sand ,g.USDA_Percent_Coarse ,g.USCS_Percent_Clay ,g.USCS_Percent_Silt , g.USCS_Percent_Sand ,g.USCS_Percent_Coarse, gi.Mapunit, s.Distribution " _
                & "FROM SV5_SoilSampleInfo s " & vbCrLf _
                & "LEFT OUTER JOIN SV5_GIS gi ON s.Soil_GUID = gi.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN SV5_GrainsizeDistribution g ON s.Soil_GUID = g.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN SV5_Classification c ON s.Soil_GUID = c.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN SV5_SWCC sw ON s.Soil_GUID =  sw.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN SV5_Permeability_k k ON s.Soil_GUID = k.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN SV5_Permeability p ON s.Soil_GUID = p.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN SV5_Compression co ON s.Soil_GUID = co.SoilGUID " & vbCrLf _
               & "LEFT OUTER JOIN SV5_kVoid kv ON s.Soil_GUID = kv.SoilGUID " & vbCrLf _
               & "LEFT OUTER JOIN " & vbCrLf _
               & "(select ss.Soil_GUID as 'Soil_GUID_1', a.SWCC_count, b.ksat_count, c.grainsize_count, d.Compression_Count, e.kVoid_Count, f.shrinkage_Count ," & vbCrLf _
               & " h.unfrozen_count, i.thermal_count, j.direct_count, k.triaxial_count,l.diffusion_count from SV5_SoilSampleInfo ss LEFT JOIN " & vbCrLf _
                & "(select st.SoilGUID as 'SoilGUID', count(st.SoilGUID) as 'SWCC_Count' from SV5_SWCC_Tempe st group by st.SoilGUID) a ON ss.Soil_GUID =  a.soilguid " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select ple.SoilGUID as 'SoilGUID', count(ple.SoilGUID) as 'Ksat_Count' from SV5_Permeability_Lab_Experimental ple group by ple.SoilGUID ) b " & vbCrLf _
                & "ON ss.Soil_GUID = b.SOILGUID " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select gd.SoilGUID as 'SoilGUID', count(gd.SoilGUID) as 'Grainsize_Count' from SV5_GrainsizeData gd group by gd.SoilGUID) c " & vbCrLf _
                & "ON ss.Soil_GUID = c.soilguid " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select oc.SoilGUID as 'SoilGUID', count(oc.SoilGUID) as 'Compression_Count' from SV5_Compression_Oedometer_Compression oc group by oc.SoilGUID) d " & vbCrLf _
                & "ON  ss.Soil_GUID =  d.soilguid " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select ke.SoilGUID as 'SoilGUID', count(ke.SoilGUID) as 'kVoid_Count' from SV5_kVoid_Experimental ke group by ke.SoilGUID) e " & vbCrLf _
                & "ON ss.Soil_GUID=e.soilguid " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select se.SoilGUID as 'SoilGUID', count(se.SoilGUID) as 'Shrinkage_Count' from SV5_Shrinkage_Experimental se group by se.SoilGUID)f ON ss.Soil_GUID = f.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select uwc.SoilGUID as 'SoilGUID', count(uwc.SoilGUID) as 'Unfrozen_Count' from SV5_UnfrozenWater_Cooling uwc group by uwc.SoilGUID) h ON ss.Soil_GUID = h.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select te.SoilGUID as 'SoilGUID', count(te.SoilGUID) as 'Thermal_Count' from SV5_Thermal_Experimental te group by te.SoilGUID)i ON ss.Soil_GUID = i.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select sbe.SoilGUID as 'SoilGUID', count(sbe.SoilGUID) as 'Direct_Count' from SV5_Shear_Box_Experimental sbe group by sbe.SoilGUID) j ON ss.Soil_GUID = j.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select ste.SoilGUID as 'SoilGUID', count(ste.SoilGUID) as 'Triaxial_Count' from SV5_Shear_Triaxial_Experimental ste group by ste.SoilGUID) k ON ss.Soil_GUID = k.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select de.SoilGUID as 'SoilGUID', count(de.SoilGUID) as 'Diffusion_Count' from SV5_Diffusion_Experimental de group by de.SoilGUID) l ON ss.Soil_GUID = l.soilguid " & vbCrLf _
                & ") data " & vbCrLf _
                & "on s.Soil_GUID = data.Soil_GUID_1 " & vbCrLf _
                & "JOIN SV5_Projects pro ON s.Project_GUID = pro.project_GUID WHERE s.Soil_Status = 'ENABLE' " & vbCrLf _
                & " ORDER BY pro.Project_Name ,s.Soilname; "
        End Function
        ''' <summary>
        ''' Same listing as the parameterless form, but filtered and optionally reduced to a count.
        ''' Its SELECT list differs from GetProjectAndSoilWithCondition_SV5Cloud by including pro.*,
        ''' all data columns, Author and Distribution.
        ''' </summary>
        Public Shared Function GetProjectAndSoil(condition As String, OnlyCount As Boolean) As String
            Dim sqlStr As String
            Dim sqltemp As String = ""
            ' Count mode shares the FROM and WHERE built below, so the count matches the row count
            ' of the listing for the same condition.
            If OnlyCount Then
                sqltemp = "SELECT  COUNT(s.Soil_GUID)  " & vbCrLf
            Else
                sqltemp = "SELECT pro.*,s.Soil_GUID, s.SoilName,s.TextureStandard,c.USDA_Texture, c.USCS_Texture, c.AASHTO_SoilGroup, s.Permeability ," _
                    & "s.SampleDate, s.Soil_Unit,s.Author ,data.* , g.USDA_Percent_Clay , g.USDA_Percent_Silt ,g.USDA_Percent_Sand ,g.USDA_Percent_Coarse ,g.USCS_Percent_Clay ,g.USCS_Percent_Silt , g.USCS_Percent_Sand ,g.USCS_Percent_Coarse, gi.Mapunit, s.Distribution " & vbCrLf
            End If
            ' The inner JOIN to SV5_Projects at the end of this FROM drops samples whose
            ' Project_GUID has no project row, in both listing and count mode.
            sqltemp = sqltemp & "FROM SV5_SoilSampleInfo s " & vbCrLf _
                & "LEFT OUTER JOIN SV5_GIS gi ON s.Soil_GUID = gi.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN SV5_GrainsizeDistribution g ON s.Soil_GUID = g.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN SV5_Classification c ON s.Soil_GUID = c.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN SV5_SWCC sw ON s.Soil_GUID =  sw.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN SV5_Permeability_k k ON s.Soil_GUID = k.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN SV5_Permeability p ON s.Soil_GUID = p.SoilGUID " & vbCrLf _
                & "LEFT OUTER JOIN SV5_Compression co ON s.Soil_GUID = co.SoilGUID " & vbCrLf _
               & "LEFT OUTER JOIN SV5_kVoid kv ON s.Soil_GUID = kv.SoilGUID " & vbCrLf _
               & "LEFT OUTER JOIN " & vbCrLf _
               & "(select ss.Soil_GUID as 'Soil_GUID_1', a.SWCC_count, b.ksat_count, c.grainsize_count, d.Compression_Count, e.kVoid_Count, f.shrinkage_Count ," & vbCrLf _
               & " h.unfrozen_count, i.thermal_count, j.direct_count, k.triaxial_count,l.diffusion_count from SV5_SoilSampleInfo ss LEFT JOIN " & vbCrLf _
                & "(select st.SoilGUID as 'SoilGUID', count(st.SoilGUID) as 'SWCC_Count' from SV5_SWCC_Tempe st group by st.SoilGUID) a ON ss.Soil_GUID =  a.soilguid " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select ple.SoilGUID as 'SoilGUID', count(ple.SoilGUID) as 'Ksat_Count' from SV5_Permeability_Lab_Experimental ple group by ple.SoilGUID ) b " & vbCrLf _
                & "ON ss.Soil_GUID = b.SOILGUID " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select gd.SoilGUID as 'SoilGUID', count(gd.SoilGUID) as 'Grainsize_Count' from SV5_GrainsizeData gd group by gd.SoilGUID) c " & vbCrLf _
                & "ON ss.Soil_GUID = c.soilguid " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select oc.SoilGUID as 'SoilGUID', count(oc.SoilGUID) as 'Compression_Count' from SV5_Compression_Oedometer_Compression oc group by oc.SoilGUID) d " & vbCrLf _
                & "ON  ss.Soil_GUID =  d.soilguid " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select ke.SoilGUID as 'SoilGUID', count(ke.SoilGUID) as 'kVoid_Count' from SV5_kVoid_Experimental ke group by ke.SoilGUID) e " & vbCrLf _
                & "ON ss.Soil_GUID=e.soilguid " & vbCrLf _
                & "LEFT JOIN " & vbCrLf _
                & "(select se.SoilGUID as 'SoilGUID', count(se.SoilGUID) as 'Shrinkage_Count' from SV5_Shrinkage_Experimental se group by se.SoilGUID)f ON ss.Soil_GUID = f.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select uwc.SoilGUID as 'SoilGUID', count(uwc.SoilGUID) as 'Unfrozen_Count' from SV5_UnfrozenWater_Cooling uwc group by uwc.SoilGUID) h ON ss.Soil_GUID = h.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select te.SoilGUID as 'SoilGUID', count(te.SoilGUID) as 'Thermal_Count' from SV5_Thermal_Experimental te group by te.SoilGUID)i ON ss.Soil_GUID = i.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select sbe.SoilGUID as 'SoilGUID', count(sbe.SoilGUID) as 'Direct_Count' from SV5_Shear_Box_Experimental sbe group by sbe.SoilGUID) j ON ss.Soil_GUID = j.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select ste.SoilGUID as 'SoilGUID', count(ste.SoilGUID) as 'Triaxial_Count' from SV5_Shear_Triaxial_Experimental ste group by ste.SoilGUID) k ON ss.Soil_GUID = k.soilguid " & vbCrLf _
                & " LEFT JOIN " & vbCrLf _
                & " (select de.SoilGUID as 'SoilGUID', count(de.SoilGUID) as 'Diffusion_Count' from SV5_Diffusion_Experimental de group by de.SoilGUID) l ON ss.Soil_GUID = l.soilguid " & vbCrLf _
                & ") data " & vbCrLf _
                & "on s.Soil_GUID = data.Soil_GUID_1 JOIN SV5_Projects pro ON s.Project_GUID = pro.project_GUID" & vbCrLf

            sqltemp = sqltemp + " WHERE s.Soil_Status = 'ENABLE' "
            ' Same raw-SQL rules as the cloud variant: use aliases from this FROM, wrap any OR in
            ' parentheses, and pass Nothing or "" for no filter.
            If condition <> "" Then
                sqltemp = sqltemp + " AND " + condition
            End If
            ' Sorts by project id, then sample name, whereas the parameterless overload sorts by
            ' project name.
            sqlStr = sqltemp + " ORDER BY pro.Project_ID ,s.Soilname ; "
            Return sqlStr
        End Function

        ''' <summary>
        ''' Lists every project once with its sample count in a COUNT column. The first half groups
        ''' projects that have samples, and the UNION ALL half adds projects without any, with 0. A
        ''' project with four samples shows 4 and an empty one shows 0; the combined result is
        ''' ordered by Project_ID.
        ''' </summary>
        Public Shared Function getPrjList() As String
            Return "SELECT * FROM (SELECT SV5_Projects.*,count(SV5_Projects.Project_GUID)" &
                                " AS 'COUNT' FROM   SV5_Projects         LEFT JOIN SV5_SoilSampleInfo    " &
                                "        ON SV5_Projects.Project_GUID = SV5_SoilSampleInfo.Project_GUID " &
                                "WHERE SV5_SoilSampleInfo.Soil_GUID IS NOT NULL " &
                                "GROUP BY SV5_Projects.Project_GUID  " &
                                "UNION ALL SELECT SV5_Projects.*,0 FROM   SV5_Projects         " &
                                "LEFT JOIN SV5_SoilSampleInfo            ON SV5_Projects.Project_GUID" &
                                " = SV5_SoilSampleInfo.Project_GUID WHERE SV5_SoilSampleInfo.Soil_GUID" &
                                " IS NULL ) ORDER BY Project_ID"
        End Function

        ''' <summary>
        ''' count(SoilID) skips samples whose SoilID is NULL. Projects with no samples do not appear
        ''' at all, unlike in getPrjList.
        ''' </summary>
        Public Shared Function getPrjSoilCountList() As String
            Return "select distinct Project_GUID, count(SoilID) as Count from SV5_SoilSampleInfo Group by Project_GUID ;"
        End Function

        ''' <summary>
        ''' Lower(SoilID) makes the sort ignore letter case; SQLite's lower() folds ASCII letters
        ''' only.
        ''' </summary>
        Public Shared Function getPrjSoilList(pGUID As Guid) As String
            Return "select Project_GUID,Soil_GUID,SoilID,SoilName,SampleDate,GISLocation from SV5_SoilSampleInfo where Project_GUID =  " & Miscelllaneous.ConvertGUIDToSql(pGUID, False) & " order by Lower(SoilID);"

        End Function

        ''' <summary>
        ''' Same project filter as getPrjSoilList, but adds texture and unit columns and puts the
        ''' newest sample date first.
        ''' </summary>
        Public Shared Function getProjectSoilList(pGUID As Guid) As String
            Return "SELECT Project_GUID,Soil_GUID,SoilID,SoilName,SampleDate,TextureStandard,Soil_Unit FROM SV5_SoilSampleInfo WHERE Project_GUID=" & Miscelllaneous.ConvertGUIDToSql(pGUID, False) & " ORDER BY SampleDate DESC;"
        End Function

        ''' <summary>
        ''' Matches on SoilID text; if several samples share that SoilID, each of their names is
        ''' returned.
        ''' </summary>
        Public Shared Function getSoilSampleName(sID As String) As String
            Return "SELECT SoilName FROM SV5_SoilSampleInfo WHERE SoilID = '" & SqlText(sID) & "';"
        End Function
        ''' <summary>
        ''' Looks up by sample GUID instead, for callers that hold the GUID rather than the SoilID.
        ''' </summary>
        Public Shared Function getSoilSampleName(sGuid As Guid) As String

            Return "SELECT SoilName FROM SV5_SoilSampleInfo WHERE Soil_GUID = " & Miscelllaneous.ConvertGUIDToSql(sGuid, False) & ";"
        End Function

        ''' <summary>
        ''' DISTINCT collapses repeated Modules values for the sample. The cloud flag only changes
        ''' how ConvertGUIDToSql renders the GUID literal.
        ''' </summary>
        Public Shared Function getSoilModules(sGUID As Guid, isCloud As Boolean) As String
            Return "SELECT DISTINCT Modules FROM SV5_SoilSampleInfo WHERE Soil_GUID = " & Miscelllaneous.ConvertGUIDToSql(sGUID, isCloud) & ";"
        End Function
        ''' <summary>
        ''' Returns the whole sample row, with the GUID literal always built in non-cloud form.
        ''' </summary>
        Public Shared Function SoilSampleInfo(sGUID As Guid) As String
            Return "SELECT * FROM SV5_SoilSampleInfo WHERE Soil_GUID = " & Miscelllaneous.ConvertGUIDToSql(sGUID, False) & ";"
        End Function
        ''' <summary>
        ''' Substring match on SoilID in the view, not on the sample name. SQLite LIKE ignores ASCII
        ''' letter case by default.
        ''' </summary>
        Public Shared Function SoilSampleByName(sName As String) As String
            Return "SELECT * FROM SV5_View_SoilInfo WHERE SoilID Like '%" & SqlText(sName) & "%';"
        End Function
        ''' <summary>
        ''' Substring match on Project_ID, whatever the parameter name suggests. An empty prjName
        ''' matches every row with a non-NULL Project_ID.
        ''' </summary>
        Public Shared Function SoilSampleByPrj(prjName As String) As String

            Return "SELECT * FROM SV5_View_SoilInfo WHERE  Project_ID Like '%" & SqlText(prjName) & "%';"
        End Function
        ''' <summary>
        ''' Finds samples by classified texture under one standard. DISTINCT removes the duplicates
        ''' the join creates when a sample has several classification rows.
        ''' </summary>
        Public Shared Function SoilByTexture(textureName As String, soilStd As String) As String
            Dim sql As String
            ' Only the exact, case-sensitive string USCS selects the USCS_Texture column; any
            ' other value searches USDA_Texture. soilStd is also matched against TextureStandard,
            ' so samples under another standard are excluded. For example, USDA with Clay matches
            ' a USDA sample whose texture contains Clay, such as Silty Clay.
            If soilStd = "USCS" Then
                sql = "SELECT DISTINCT SV5_View_SoilInfo.* FROM SV5_View_SoilInfo, SV5_Classification WHERE SV5_View_SoilInfo.Soil_GUID = SV5_Classification.SoilGUID AND SV5_View_SoilInfo.TextureStandard = '" & SqlText(soilStd) & "' AND SV5_Classification.USCS_Texture Like '%" & SqlText(textureName) & "%';"
            Else
                sql = "SELECT DISTINCT SV5_View_SoilInfo.* FROM SV5_View_SoilInfo, SV5_Classification WHERE SV5_View_SoilInfo.Soil_GUID = SV5_Classification.SoilGUID AND SV5_View_SoilInfo.TextureStandard = '" & SqlText(soilStd) & "' AND SV5_Classification.USDA_Texture Like '%" & SqlText(textureName) & "%';"
            End If
            Return sql

        End Function

        ''' <summary>
        ''' Writes a project row from an SV5OneProject. Text fields go through
        ''' ConvertEscapeSequences and the GUID through ConvertGUIDToSql, both given the cloud flag,
        ''' so the literals suit the target store.
        ''' </summary>
        Public Shared Function insertNewProject(aProject As SV5OneProject, isSVCloud As Boolean) As String


            ' With REPLACE INTO, a row conflicting on a unique key is deleted and this one
            ' inserted. Columns not listed here, such as Project_Lead, Notes and
            ' Project_Authorized, then take their defaults instead of keeping earlier values.
            ' Start_Date is stored as yyyy-MM-dd, so any time of day is dropped.
            Return "REPLACE INTO SV5_Projects (Project_GUID,Project_ID,Project_Name,Start_Date,Description,CompanyName,Address,City,Province,Country,Project_Folder,Project_Level) VALUES ( " _
                   + Miscelllaneous.ConvertGUIDToSql(aProject.Project_GUID, isSVCloud) + "," _
                   + "'" + Miscelllaneous.ConvertEscapeSequences(isSVCloud, aProject.Project_ID) + "','" _
                   + Miscelllaneous.ConvertEscapeSequences(isSVCloud, aProject.Project_Name) + "','" _
                   + aProject.Start_Date.ToString("yyyy-MM-dd") + "','" _
                   + Miscelllaneous.ConvertEscapeSequences(isSVCloud, aProject.Description) + "','" _
                   + Miscelllaneous.ConvertEscapeSequences(isSVCloud, aProject.Company) + "','" _
                   + Miscelllaneous.ConvertEscapeSequences(isSVCloud, aProject.Address) + "','" _
                   + Miscelllaneous.ConvertEscapeSequences(isSVCloud, aProject.City) + "','" _
                   + Miscelllaneous.ConvertEscapeSequences(isSVCloud, aProject.Province) + "','" _
                   + Miscelllaneous.ConvertEscapeSequences(isSVCloud, aProject.Country) + "','" _
                   + Miscelllaneous.ConvertEscapeSequences(isSVCloud, aProject.Project_Folder) + "','" _
                   + Miscelllaneous.ConvertEscapeSequences(isSVCloud, aProject.Project_Level) + "');"

        End Function

    End Class

End Namespace
