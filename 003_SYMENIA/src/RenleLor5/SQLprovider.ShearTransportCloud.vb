' Builds SQL statement strings for soil material records; nothing here opens a connection or runs
' a query. The shear strength and adsorption writers gather column-to-literal pairs in a
' dictionary and hand them to DBController.ReplaceSQLCreator. Every other function joins the SQL
' text directly. Text values are wrapped in single quotes with embedded quotes doubled. GUIDs go
' through Miscelllaneous.ConvertGUIDToSql, whose format depends on the isSVCloud flag, and doubles
' go through Miscelllaneous.ConvertDoubleToString. The cloud soil query and the column-name query
' list the same aliases in the same order, so the second can label the columns of the first by
' position.
Imports System.Xml.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports SYMENIA.SYMENIAUtilities
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.SQLite
Imports SYMENIA.GeometrySQLDataProvider
Imports SYMENIA.SVSFEModels.Materials
Imports System.Linq

Namespace RenleLor5
Partial Public Class SQLprovider


#Region "Shear Strength Parameters"
    ''' <summary>
    ''' Returns Nothing when the soil, its aSlopeSoil or its MaterialStrength is missing, so callers
    ''' must handle Nothing rather than a statement. The nested HoekBrown, HoekBrown_Gen,
    ''' BartonBandis, MorhCoulomb and PowerCurve objects are not checked and are read
    ''' unconditionally.
    ''' </summary>
    Public Shared Function ReplaceOneShearStrength(oneSoil As OneSoil, isSVCloud As Boolean) As String
        If oneSoil Is Nothing OrElse oneSoil.aSlopeSoil Is Nothing OrElse oneSoil.aSlopeSoil.MaterialStrength Is Nothing Then
            Return Nothing
        End If
        ' Each key is a column name of SV5_Shear_Strength and each value is the SQL literal for
        ' it. Dictionary.Add throws on a repeated key, so every column may appear only once.
        Dim aShearDic = New Dictionary(Of String, String)
        ' The GUID literal format follows isSVCloud, so the same soil can yield different text for
        ' the local and cloud databases.
        aShearDic.Add("SoilGUID", Miscelllaneous.ConvertGUIDToSql(oneSoil.SoilGUID, isSVCloud))
        ' Doubling single quotes keeps the identifier a single literal; for example Till 'A'
        ' becomes 'Till ''A'''.
        aShearDic.Add("Soil_Id", "'" + Replace(oneSoil.SoilID, "'", "''") + "'")
        ' The strength method enum is stored as its integer value, not its name.
        aShearDic.Add("Shear_Strength_Method", CInt(oneSoil.MaterialStrengthIndex).ToString)
        'HoekBrown
        aShearDic.Add("HB_UCS", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown.UCS))
        aShearDic.Add("HB_mb", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown.mb))
        aShearDic.Add("HB_s", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown.s))
        aShearDic.Add("HB_mr", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown.mr))
        aShearDic.Add("HB_sr", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown.sr))
        aShearDic.Add("HB_mi", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown.mi))
        aShearDic.Add("HB_GSI", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown.GSI))
        aShearDic.Add("HB_D", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown.D))
        'HoekBrownGeneralized
        aShearDic.Add("HBG_UCS", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.UCS))
        aShearDic.Add("HBG_mb", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.mb))
        aShearDic.Add("HBG_a", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.a))
        aShearDic.Add("HBG_s", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.s))
        aShearDic.Add("HBG_mr", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.mr))
        aShearDic.Add("HBG_ar", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.ar))
        aShearDic.Add("HBG_sr", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.sr))
        aShearDic.Add("HBG_mi", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.mi))
        aShearDic.Add("HBG_GSI", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.GSI))
        aShearDic.Add("HBG_D", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.D))
        aShearDic.Add("HBG_md", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.md))

        'BartonBandis
        aShearDic.Add("BB_phir", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.BartonBandis.phir))
        aShearDic.Add("BB_JRC", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.BartonBandis.JRC))
        aShearDic.Add("BB_JCS", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.BartonBandis.JCS))

        'MorhCoulomb
        aShearDic.Add("MC_c", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.c))
        aShearDic.Add("MC_Phai", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai))

        'PowerCurve_1
        aShearDic.Add("PC1_c", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.PowerCurve_1.c))
        aShearDic.Add("PC1_a", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.PowerCurve_1.a))
        aShearDic.Add("PC1_b", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.PowerCurve_1.b))
        'PowerCurve_2
        aShearDic.Add("PC2_c", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.c))
        aShearDic.Add("PC2_a", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.a))
        aShearDic.Add("PC2_b", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.b))
        aShearDic.Add("PC2_d", Miscelllaneous.ConvertDoubleToString(oneSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.d))


        ' The table name and the column/value pairs are turned into the final statement by
        ' ReplaceSQLCreator, whose output this function returns unchanged.
        Return DBController.ReplaceSQLCreator("SV5_Shear_Strength", aShearDic)
    End Function

#End Region

#Region "Adsorption Parameters"
    ''' <summary>
    ''' Unlike the writers, this lookup always formats the GUID with False, the non-cloud form.
    ''' </summary>
    Public Shared Function GetOneAdsorption(ByVal sGUID As Guid) As String
        Return "SELECT * FROM SV5_Adsorption WHERE SV5_Adsorption.SoilGUID = " & Miscelllaneous.ConvertGUIDToSql(sGUID, False) & ";"

    End Function
    Public Shared Function ReplaceOneAdsorption(ByVal oneSoil As OneSoil, isSVCloud As Boolean) As String
        ' Both Adsorption and SoilSettings_CHEMFLUX must be present, because the row mixes values
        ' from the two objects.
        If oneSoil Is Nothing OrElse oneSoil.Adsorption Is Nothing OrElse oneSoil.SoilSettings_CHEMFLUX Is Nothing Then
            Return Nothing
        End If
        Dim aAdsorptionDic = New Dictionary(Of String, String)
        ' The GUID and ID come from the Adsorption object rather than from oneSoil itself, unlike
        ' the shear strength row.
        aAdsorptionDic.Add("SoilGUID", Miscelllaneous.ConvertGUIDToSql(oneSoil.Adsorption.SoilGUID, isSVCloud))
        aAdsorptionDic.Add("Soil_Id", "'" + Replace(oneSoil.Adsorption.Soil_ID, "'", "''") + "'")
        aAdsorptionDic.Add("Adsorption_Test_Method", "'" + Replace(oneSoil.Adsorption.Adsorption_Test_Method, "'", "''") + "'")
        aAdsorptionDic.Add("Adsorption_Technician", "'" + Replace(oneSoil.Adsorption.Adsorption_Technician, "'", "''") + "'")
        aAdsorptionDic.Add("Adsorption_Lab_Notes", "'" + Replace(oneSoil.Adsorption.Adsorption_Lab_Notes, "'", "''") + "'")
        ' The test date is written as a quoted year-month-day string, not as a numeric date.
        aAdsorptionDic.Add("Adsorption_Test_Date", "'" + oneSoil.Adsorption.Adsorption_Test_Date.ToString("yyyy-MM-dd") + "'")
        ' Model_Type is stored as its enum integer.
        aAdsorptionDic.Add("Model_Type", CInt(oneSoil.Adsorption.Model_Type).ToString)
        ' The model coefficients Kd, K, N, Alpha and Beta are read from the CHEMFLUX settings; c
        ' and the temperature below come from the Adsorption record.
        aAdsorptionDic.Add("Kd", Miscelllaneous.ConvertDoubleToString(oneSoil.SoilSettings_CHEMFLUX.adsKd))
        aAdsorptionDic.Add("K", Miscelllaneous.ConvertDoubleToString(oneSoil.SoilSettings_CHEMFLUX.adsK))
        aAdsorptionDic.Add("N", Miscelllaneous.ConvertDoubleToString(oneSoil.SoilSettings_CHEMFLUX.adsN))
        aAdsorptionDic.Add("Alpha", Miscelllaneous.ConvertDoubleToString(oneSoil.SoilSettings_CHEMFLUX.adsAlpha))
        aAdsorptionDic.Add("Beta", Miscelllaneous.ConvertDoubleToString(oneSoil.SoilSettings_CHEMFLUX.adsBeta))
        aAdsorptionDic.Add("c", Miscelllaneous.ConvertDoubleToString(oneSoil.Adsorption.c))
        aAdsorptionDic.Add("Adsorption_Temperature", Miscelllaneous.ConvertDoubleToString(oneSoil.Adsorption.Adsorption_Temperature))


        ' As with the shear strength row, ReplaceSQLCreator assembles the statement from the
        ' dictionary.
        Return DBController.ReplaceSQLCreator("SV5_Adsorption", aAdsorptionDic)
    End Function
    Public Shared Function DeleteAdsorptionLabDataSet(ByVal sGuid As Guid, isSVCloud As Boolean) As String
        ' Removes every experimental row for the soil at once. The IN list holds the single
        ' formatted GUID.
        Return "DELETE FROM SV5_Adsorption_Experimental WHERE SoilGUID in (" & Miscelllaneous.ConvertGUIDToSql(sGuid, isSVCloud) & ");"
    End Function
    ''' <summary>
    ''' Insert Adsorption Lab Data
    ''' </summary>
    ''' <param name="sGUID">SoilGUID</param>
    ''' <param name="sID">SoilID</param>
    ''' <param name="concentration">Concentration</param>
    ''' <param name="Suction">Suction</param>
    ''' <param name="Sorbed">Sorbed</param>
    Public Shared Function InsertAdsorptionLabData(ByVal sGUID As Guid, ByVal sID As String, ByVal concentration As Double, ByVal Suction As Double, ByVal Sorbed As Double, isSVCloud As Boolean) As String
        ' Produces one row per call, so a lab data set of n points needs n separate statements.
        ' The ID is quoted and its single quotes doubled, like the other text values.
        Return "INSERT INTO SV5_Adsorption_Experimental(SoilGUID, Soil_Id, adseConcentration, adseSuction, adseSolute_Sorbed ) " &
            "VALUES(" & Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ", '" & Replace(sID, "'", "''") & "', " & Miscelllaneous.ConvertDoubleToString(concentration) & ", " & Miscelllaneous.ConvertDoubleToString(Suction) & ", " & Miscelllaneous.ConvertDoubleToString(Sorbed) & ");"
    End Function

    Public Shared Function GetAdsorptionLabData(ByVal sGUID As Guid, isSVCloud As Boolean) As String
        ' Rows come back sorted by ascending concentration, so readers receive the points in curve
        ' order without sorting them again.
        Return "SELECT * FROM SV5_Adsorption_Experimental ae WHERE ae.[SoilGUID] = " & Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & " ORDER BY ae.[adseConcentration] ASC ;"
    End Function
#End Region
#Region "Diffusion Parameters"
    Public Shared Function GetOneDiffusion(ByVal sGUID As Guid) As String
        ' Uses the non-cloud GUID format, matching GetOneAdsorption.
        Return "SELECT * FROM SV5_Diffusion WHERE SV5_Diffusion.SoilGUID = " & Miscelllaneous.ConvertGUIDToSql(sGUID, False) & ";"

    End Function
    Public Shared Function DeleteDiffusionLabDataSet(ByVal sGuid As Guid, isSVCloud As Boolean) As String
        ' Clears the whole diffusion lab data set for one soil, mirroring
        ' DeleteAdsorptionLabDataSet.
        Return "DELETE FROM SV5_Diffusion_Experimental WHERE SoilGUID in (" & Miscelllaneous.ConvertGUIDToSql(sGuid, isSVCloud) & ");"
    End Function
    ''' <summary>
    ''' Insert Diffusion Lab Data
    ''' </summary>
    ''' <param name="sGUID">SoilGUID</param>
    ''' <param name="sID">SoilID</param>
    ''' <param name="Suction">Suction</param>
    ''' <param name="De">Diffusion</param>
    Public Shared Function InsertDiffusionLabData(ByVal sGUID As Guid, ByVal sID As String, ByVal Suction As Double, ByVal De As Double, isSVCloud As Boolean) As String
        ' Writes one suction/diffusion point per statement; the column order must match the VALUES
        ' order.
        Return "INSERT INTO SV5_Diffusion_Experimental(SoilGUID, Soil_Id, difeSuction, difeDe ) " &
            "VALUES(" & Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ", '" & Replace(sID, "'", "''") & "',  " & Miscelllaneous.ConvertDoubleToString(Suction) & ", " & Miscelllaneous.ConvertDoubleToString(De) & ");"
    End Function

    Public Shared Function GetDiffusionLabData(ByVal sGUID As Guid, isSVCloud As Boolean) As String
        ' Points are returned in ascending suction order.
        Return "SELECT * FROM SV5_Diffusion_Experimental ae WHERE ae.SoilGUID = " & Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & " ORDER BY ae.difeSuction ASC ;"
    End Function
#End Region
#Region "OneMaterial"
    Public Shared Function GetMaterialInfo(ByVal strMaterialGUIDs As String) As String
        ' strMaterialGUIDs is inserted verbatim into the IN list, so the caller must pass already
        ' formatted, comma-separated GUID literals. The project join is expressed in the WHERE
        ' clause, so a soil without a matching project row is not returned.
        Return "SELECT p.Project_ID,p.Project_Name,p.Project_Level,s.* FROM SV5_SoilSampleInfo s, SV5_Projects p" & _
            " WHERE p.Project_GUID = s.Project_GUID And s.Soil_GUID in ( " & strMaterialGUIDs & " );"
    End Function
#End Region

#Region "SVLoud"
    ''' <summary>
    ''' Create SQL for adding User_Project database.
    ''' </summary>
    ''' <param name="aProject">OneProject</param>
    ''' <returns>sql string</returns>
    Public Shared Function insertUserProject_SVCLOUD(ByVal aProject As SV5OneProject, ByVal Userid As Integer) As String
        ' REPLACE INTO overwrites any existing row with the same key instead of failing on a
        ' duplicate. The user ID is appended as a bare integer, the GUID is quoted from ToString
        ' rather than ConvertGUIDToSql, and the timestamp comes from now() on the database side.
        Return "REPLACE INTO SV5_User_Project (SV5_User_ID,SV5_Project_GUID,SV5_User_Project_createtime) " & _
            "VALUES ( " & Userid & ",'" & aProject.Project_GUID.ToString() & "', now());"
    End Function
    ''' <summary>
    ''' Create SQL for adding User_Soil database.
    ''' </summary>
    ''' <param name="sGUID">Soil_GUID</param>
    ''' <param name="Userid">User_ID</param>
    ''' <returns>sql string</returns>
    Public Shared Function insertUserSoil_SVCLOUD(ByVal sGUID As Guid, ByVal Userid As Integer) As String
        ' Same pattern as insertUserProject_SVCLOUD, linking a user to a soil instead of a
        ' project.
        Return "REPLACE INTO SV5_User_Soil (SV5_User_ID,SV5_Soil_GUID,SV5_User_Soil_createtime) " & _
            "VALUES ( " & Userid & ",'" & sGUID.ToString() & "', now());"
    End Function
    ''' <summary>
    ''' Create SQL for selecting one project from SVCloud database
    ''' </summary>
    ''' <param name="pGUID">Project_GUID</param>
    ''' <returns>sql string</returns>
    Public Shared Function selectOneUserProject_SVCLOUD(ByVal pGUID As Guid) As String
        ' Only projects with an ENABLE user link are returned. A project linked to several enabled
        ' users comes back once per link. The stored GUID is lowercased before comparison, so the
        ' literal must also be lower case for a match.
        Return "SELECT p.* FROM SV5_Projects p , SV5_User_Project u WHERE p.Project_GUID =  u.SV5_Project_GUID AND u.SV5_User_Project_status = 'ENABLE' AND lower(p.Project_GUID) = " & Miscelllaneous.ConvertGUIDToSql(pGUID, True) & " ;"
    End Function
    ''' <summary>
    ''' Create SQL for selecting one soil information from SVCloud database.
    ''' </summary>
    ''' <param name="sGUID">Soil_GUID</param>
    ''' <returns>sql string </returns>
    Public Shared Function selectOneSoilInformation_SVCLOUD_MVIP(ByVal sGUID As Guid) As String
        ' Reads from SV5_SoilSampleInfo_NCHRP with SELECT *. Because SV5_Thermal is joined twice
        ' (t and th), its columns appear twice in the result.
        Return " SELECT * " + vbCrLf +
" FROM SV5_SoilSampleInfo_NCHRP s " + vbCrLf +
" LEFT OUTER JOIN SV5_Stations st ON s.Station_GUID = st.Station_GUID " + vbCrLf +
" LEFT OUTER JOIN SV5_GrainsizeDistribution g ON s.Soil_GUID = g.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Classification c ON s.Soil_GUID = c.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_VolumeMass v ON s.Soil_GUID = v.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Bitumen b ON s.Soil_GUID = b.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_SWCC sw ON s.Soil_GUID =  sw.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Shrinkage sh ON s.Soil_GUID = sh.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Permeability_k k ON s.Soil_GUID = k.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Permeability p ON s.Soil_GUID = p.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Compression co ON s.Soil_GUID = co.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_kVoid kv ON s.Soil_GUID = kv.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Unfrozen u ON s.Soil_GUID = u.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Specific_Heat h ON s.Soil_GUID = h.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Thermal t ON s.Soil_GUID = t.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Shear_Box sb ON s.Soil_GUID = sb.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Shear_Triaxial ts ON s.Soil_GUID = ts.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Adsorption ad ON s.Soil_GUID = ad.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Diffusion di ON s.Soil_GUID = di.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Thermal th ON s.Soil_GUID = th.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Shear_Strength ss ON s.Soil_GUID = ss.SoilGUID " + vbCrLf +
 " WHERE lower(s.Soil_GUID) =  " + Miscelllaneous.ConvertGUIDToSql(sGUID, True) + ";"
    End Function
    Public Shared Function selectOneSoilInformation_SVCLOUD(ByVal sGUID As Guid) As String
        ' The select list names each alias explicitly in join order.
        ' selectOneSoilInformation_column relies on this order to name the result columns by
        ' position. Left joins keep the sample row even when a property table has no matching row,
        ' leaving those columns null.
        Return " SELECT s.*, st.*, g.*,c.*,v.*,b.*,sw.*,sh.*,k.*,p.*,co.*,kv.*,u.*,h.*,t.*,sb.*,ts.*,ad.*,di.*,th.*,ss.* " + vbCrLf +
" FROM SV5_SoilSampleInfo s " + vbCrLf +
" LEFT OUTER JOIN SV5_Stations st ON s.Station_GUID = st.Station_GUID " + vbCrLf +
" LEFT OUTER JOIN SV5_GrainsizeDistribution g ON s.Soil_GUID = g.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Classification c ON s.Soil_GUID = c.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_VolumeMass v ON s.Soil_GUID = v.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Bitumen b ON s.Soil_GUID = b.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_SWCC sw ON s.Soil_GUID =  sw.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Shrinkage sh ON s.Soil_GUID = sh.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Permeability_k k ON s.Soil_GUID = k.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Permeability p ON s.Soil_GUID = p.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Compression co ON s.Soil_GUID = co.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_kVoid kv ON s.Soil_GUID = kv.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Unfrozen u ON s.Soil_GUID = u.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Specific_Heat h ON s.Soil_GUID = h.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Thermal t ON s.Soil_GUID = t.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Shear_Box sb ON s.Soil_GUID = sb.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Shear_Triaxial ts ON s.Soil_GUID = ts.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Adsorption ad ON s.Soil_GUID = ad.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Diffusion di ON s.Soil_GUID = di.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Thermal th ON s.Soil_GUID = th.SoilGUID " + vbCrLf +
" LEFT OUTER JOIN SV5_Shear_Strength ss ON s.Soil_GUID = ss.SoilGUID " + vbCrLf +
 " WHERE lower(s.Soil_GUID) =  " + Miscelllaneous.ConvertGUIDToSql(sGUID, True) + ";"
    End Function


    Public Shared Function selectOneSoilInformation_column() As String
        Return "select name from  " + vbCrLf +
"(select 's.'||name as 'name', 1, cid  from pragma_table_info('SV5_SoilSampleInfo') UNION " + vbCrLf +
"select 'st.'||name,2, cid  from pragma_table_info('SV5_Stations') UNION  " + vbCrLf +
"select 'g.'||name,3, cid  from pragma_table_info('SV5_GrainsizeDistribution') UNION  " + vbCrLf +
"select 'c.'||name,4, cid  from pragma_table_info('SV5_Classification') UNION  " + vbCrLf +
"select 'v.'||name,5, cid  from pragma_table_info('SV5_VolumeMass') UNION  " + vbCrLf +
"select 'b.'||name,6, cid  from pragma_table_info('SV5_Bitumen') UNION  " + vbCrLf +
"select 'sw.'||name,7, cid  from pragma_table_info('SV5_SWCC') UNION  " + vbCrLf +
"select 'sh.'||name,8, cid  from pragma_table_info('SV5_Shrinkage') UNION  " + vbCrLf +
"select 'k.'||name,9, cid  from pragma_table_info('SV5_Permeability_k') UNION  " + vbCrLf +
"select 'p.'||name,10, cid  from pragma_table_info('SV5_Permeability') UNION  " + vbCrLf +
"select 'co.'||name,11 , cid from pragma_table_info('SV5_Compression') UNION  " + vbCrLf +
"select 'kv.'||name,12, cid  from pragma_table_info('SV5_kVoid') UNION  " + vbCrLf +
"select 'u.'||name,13, cid  from pragma_table_info('SV5_Unfrozen') UNION  " + vbCrLf +
"select 'h.'||name,14, cid  from pragma_table_info('SV5_Specific_Heat') UNION  " + vbCrLf +
"select 't.'||name,15 , cid from pragma_table_info('SV5_Thermal') UNION  " + vbCrLf +
"select 'sb.'||name,16 , cid from pragma_table_info('SV5_Shear_Box') UNION  " + vbCrLf +
"select 'ts.'||name,17, cid  from pragma_table_info('SV5_Shear_Triaxial') UNION  " + vbCrLf +
"select 'ad.'||name,18 , cid from pragma_table_info('SV5_Adsorption') UNION  " + vbCrLf +
"select 'di.'||name,19, cid  from pragma_table_info('SV5_Diffusion') UNION  " + vbCrLf +
"select 'th.'||name,20, cid  from pragma_table_info('SV5_Thermal') UNION  " + vbCrLf +
"select 'ss.'||name,21, cid  from pragma_table_info('SV5_Shear_Strength') order by 2,3) a;"
    End Function
#End Region

End Class
End Namespace
