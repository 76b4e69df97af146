Imports System.Data.SQLite
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous
Imports SYMENIA.SVSFEModels

Namespace RenleLor5

    Partial Public Class SQLprovider
        ''' <summary>
        ''' Inserts a new volumeMass
        ''' </summary>
        Public Shared Function insertVolumeMass(oneSoil As SVSFEModels.Materials.OneSoil, isSVCloud As Boolean) As String
            ' Starts as an empty string so that a soil without general or SVFlux settings yields
            ' "" rather than a partial statement; callers should treat "" as nothing to run.
            Dim sqlQuery As String = ""
            If oneSoil Is Nothing Then
            ElseIf oneSoil.SoilSettings_General Is Nothing Then
            ElseIf oneSoil.SoilSettings_SVFlux Is Nothing Then
            Else
                ' Column order must match the value order below: the ten measured values come
                ' first, then the nine lock flags in the same sequence. The Porosity column is
                ' filled from satVWC and the lockedVWC column from SelectedVWC. REPLACE INTO in
                ' SQLite removes any row that clashes on a unique key before inserting, so saving
                ' a soil again overwrites its row instead of failing.
                sqlQuery = "REPLACE INTO SV5_VolumeMass (SoilGUID, Soil_Id, SpecificGravity, WaterContent, Porosity, VoidRatio, DryDensity, TotalDensity, TotalUnitWeight, Saturation, VolumetricWaterContent, lockedSpecificGravity, lockedWaterContent, lockedPorosity, lockedVoidRatio, lockedDryDensity, lockedTotalDensity, lockedTotalUnitWeight, lockedSaturation, lockedVWC ) " +
                      "VALUES (" + ConvertGUIDToSql(oneSoil.SoilGUID, isSVCloud) + ", '" + ConvertEscapeSequences(isSVCloud, oneSoil.SoilID) + "'," +
                      SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(oneSoil.SoilSettings_General.SpecificGravity) + "," +
                      SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(oneSoil.SoilSettings_General.WaterContent) + "," +
                      SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(oneSoil.SoilSettings_General.satVWC) + "," +
                      SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(oneSoil.SoilSettings_General.VoidRatio) + "," +
                      SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(oneSoil.SoilSettings_General.DryDensity) + "," +
                      SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(oneSoil.SoilSettings_General.TotalDensity) + "," +
                      SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(oneSoil.SoilSettings_General.UnitWeight) + "," +
                      SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(oneSoil.SoilSettings_General.Saturation) + "," +
                      SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(oneSoil.SoilSettings_General.VolumetricWaterContent) + "," &
                      CInt(oneSoil.SoilSettings_General.SelectedSpecificGravity) & ", " &
                      CInt(oneSoil.SoilSettings_General.SelectedWaterContent) & ", " &
                      CInt(oneSoil.SoilSettings_General.SelectedPorosity) & ", " &
                      CInt(oneSoil.SoilSettings_General.SelectedVoidRatio) & ", " &
                      CInt(oneSoil.SoilSettings_General.SelectedDryDensity) & ", " &
                      CInt(oneSoil.SoilSettings_General.SelectedTotalDensity) & ", " &
                      CInt(oneSoil.SoilSettings_General.SelectedUnitWeight) & ", " &
                      CInt(oneSoil.SoilSettings_General.SelectedSaturation) & ", " &
                      CInt(oneSoil.SoilSettings_General.SelectedVWC) & "); "
            End If
            ' Empty string when oneSoil, SoilSettings_General or SoilSettings_SVFlux is Nothing;
            ' otherwise a single REPLACE statement ending in a semicolon.
            Return sqlQuery
        End Function

        ''' <summary>
        ''' Builds one REPLACE row for SV5_Textures from a texture that passes its own IsValidated
        ''' check. Texture text is always escaped with the non-cloud mode.
        ''' </summary>
        Public Shared Function insertTexture(aTexture As SVSFEModels.Materials.Texture) As String
            Dim sqlQuery As String
            If aTexture Is Nothing Then
                sqlQuery = ""
            ElseIf aTexture.IsValidated() = False Then
                sqlQuery = ""
            Else
                ' Texture_ID is written without quotes, so it is stored as a number; the three
                ' text fields are quoted after escaping.
                sqlQuery = "REPLACE INTO SV5_Textures (Texture_id,System,Texture,Abbreviation) " _
                    & "VALUES (" & aTexture.Texture_ID & ", '" & ConvertEscapeSequences(False, aTexture.System) & "', '" & ConvertEscapeSequences(False, aTexture.cla) & "', '" & ConvertEscapeSequences(False, aTexture.Abbreviation) & "') ;"
            End If
            Return sqlQuery
        End Function

        ''' <summary>
        ''' Gets the default GIS location for a soil
        ''' </summary>
        Public Shared Function getSoilGISLocation(sGuid As Guid) As String
            ' The GUID is matched against Station_GUID, so the caller must pass the sample
            ' station's GUID, not the soil's own GUID.
            Return "SELECT * " &
                                     " FROM SV5_SampleLocations" &
                                     " WHERE Station_GUID = " & ConvertGUIDToSql(sGuid, False) & ";"
        End Function

        ''' <summary>
        ''' There is no null check, so gisLocation must be set. Latitude and longitude are stored as
        ''' degree, minute and second numbers plus a quoted direction text each.
        ''' </summary>
        Public Shared Function insertGISLocation(gisLocation As SVSFEModels.Materials.GISLocation) As String
            Dim sqlQuery As String
            ' LatDir and LongDir are placed between quotes as they are, without
            ' ConvertEscapeSequences.
            sqlQuery = "REPLACE INTO SV5_SampleLocations" &
            " (Station_GUID,LatDegree,LatMinute,LatSecond,LatDirection,LongDegree,LongMinute,LongSecond,LongDirection)" &
            " VALUES (" & ConvertGUIDToSql(gisLocation.StationGUID, False) & ", " & ConvertDoubleToString(gisLocation.LatDegree) & ", " &
            ConvertDoubleToString(gisLocation.LatMin) & ", " & ConvertDoubleToString(gisLocation.LatSec) & ", '" & gisLocation.LatDir & "', " &
            ConvertDoubleToString(gisLocation.LongDegree) & ", " & ConvertDoubleToString(gisLocation.LongMin) & ", " &
            ConvertDoubleToString(gisLocation.LongSec) & ", '" & gisLocation.LongDir & "');"
            Return sqlQuery
        End Function

        ''' <summary>
        ''' Writes the descriptive header row of a soil, which the other per-soil tables refer to
        ''' through its GUID. newSoil must not be Nothing.
        ''' </summary>
        Public Shared Function insertSoilSample(newSoil As SVSFEModels.Materials.OneSoil, isSVCloud As Boolean) As String
            Dim sqlQuery As String

            ' Compacted, Disturbed and Remoulded are joined with &, so a Boolean value is stored
            ' as the text True or False. Depth and YearPublished use the default string conversion
            ' rather than ConvertDoubleToString. Modules is always the fixed list '1,3,4,13,2' on
            ' insert; updateSoilModules changes it later. Soil_Version records
            ' GlobalSettings.SoftwareVersion at the time of saving.
            sqlQuery = "REPLACE INTO SV5_SoilSampleInfo" &
                " (Soil_GUID,Project_GUID,SoilID,SoilName,SampleDate,TextureStandard,Soil_Unit,DepthSampled_m,Compacted,Disturbed,Remoulded,OtherStates,Station_GUID, Modules, Soil_Version,Author,Paper_Name,Year_Published,Publisher,Journal_Name,Volume,Page_Numbers,Figure_Title,Soil_Memo) " &
                " VALUES (" & ConvertGUIDToSql(newSoil.SoilGUID, isSVCloud) & "," & ConvertGUIDToSql(newSoil.PrjGUID, isSVCloud) & ",'" & ConvertEscapeSequences(isSVCloud, newSoil.SoilID) & "','" & ConvertEscapeSequences(isSVCloud, newSoil.SoilName) &
                "','" & newSoil.DateSampled.ToString("yyyy-MM-dd") & "','" & newSoil.TextureStandard & "','" & newSoil.SoilUnit.ToString() &
                "','" & newSoil.Depth & "','" & newSoil.Compacted & "','" & newSoil.Disturbed & "','" & newSoil.Remoulded & "','" & ConvertEscapeSequences(isSVCloud, newSoil.StateOther) & "'," & ConvertGUIDToSql(newSoil.StationGUID, isSVCloud) & ", " &
                "'1,3,4,13,2'" & " ,'" & GlobalSettings.SoftwareVersion & "', '" & ConvertEscapeSequences(isSVCloud, newSoil.Author) & "', '" & ConvertEscapeSequences(isSVCloud, newSoil.PaperName) & "', " & newSoil.YearPublished.ToString() & ", '" & ConvertEscapeSequences(isSVCloud, newSoil.Publisher) & "', '" & ConvertEscapeSequences(isSVCloud, newSoil.JournalName) & "', '" & ConvertEscapeSequences(isSVCloud, newSoil.Volume) & "', '" & ConvertEscapeSequences(isSVCloud, newSoil.PageNumbers) & "', '" & ConvertEscapeSequences(isSVCloud, newSoil.FigureTitle) & "','" & ConvertEscapeSequences(isSVCloud, newSoil.Description) & "' )" & ";"

            Return sqlQuery

        End Function
        ''' <summary>
        ''' Sieve are reported in US Standard sieve sizes
        ''' </summary>
        Public Shared Function getSieveASTM() As String
            ' Each column is aliased, so a reader of the result must use names such as "Diameter
            ' (mm)" and not Diameter_mm. The rows come coarsest first.
            Dim sqlQuery As String
            sqlQuery = "select " &
            "sieve as 'Sieve', " &
            "Diameter_mm as 'Diameter (mm)', " &
            "Diameter_in as 'Diameter (in)', " &
            "Category as 'Category' " &
            "from SV5_Grainsize_Sieve_ASTM_Sizes order by Diameter_mm desc ;"
            Return sqlQuery
        End Function

        Public Shared Function getUSDA() As String
            Dim sqlQuery As String
            ' USDA and USCS ranges share one table and are separated by the Standard column. They
            ' are sorted from smallest diameter up, the reverse of the sieve list.
            sqlQuery = "select Range, Diameter_mm, Category from SV5_Grainsize_USDA_USCS Where Standard = 'USDA' order by Diameter_mm;"
            Return sqlQuery
        End Function

        Public Shared Function getUSSC() As String
            Dim sqlQuery As String
            ' Same query as getUSDA except that the filter is 'USCS'.
            sqlQuery = "select Range, Diameter_mm, Category from SV5_Grainsize_USDA_USCS Where Standard = 'USCS' order by Diameter_mm;"
            Return sqlQuery
        End Function

        ''' <summary>
        ''' Stores the test header of a soil's grain-size distribution; the measured points are
        ''' written separately by ReplaceGSdata. Strings are always escaped in non-cloud mode here.
        ''' </summary>
        Public Shared Function insertGSDistribution(newGSDis As SVSFEModels.Materials.GrainsizeDistribution) As String
            Dim sqlQuery As String
            ' Soil_Id goes through ToString before escaping, so any Soil_Id type gives quoted
            ' text.
            sqlQuery = "REPLACE INTO SV5_GrainsizeDistribution" &
                " (SoilGUID,Soil_Id,Test_Date,Test_Standard,Test_Method,Lab_Name,Lab_Location,Lab_Notes)" &
                " VALUES (" & ConvertGUIDToSql(newGSDis.SoilGUID, False) & ",'" & ConvertEscapeSequences(False, newGSDis.Soil_Id.ToString()) & "','" & newGSDis.Test_Date.ToString("yyyy-MM-dd") &
                "','" & ConvertEscapeSequences(False, newGSDis.Test_Standard) & "','" & ConvertEscapeSequences(False, newGSDis.Test_Method) & "','" & ConvertEscapeSequences(False, newGSDis.Lab_Name) &
                "','" & ConvertEscapeSequences(False, newGSDis.Lab_Location) & "','" & ConvertEscapeSequences(False, newGSDis.Lab_Notes) & "');"
            Return sqlQuery
        End Function

        ''' <summary>
        ''' Writes a soil's USDA, USCS and AASHTO classification together with its Atterberg limits.
        ''' </summary>
        Public Shared Function insertClassification(oneClassification As SVSFEModels.Materials.Classification, isSVCloud As Boolean, Project_Level As String) As String
            Dim sqlQuery As String

            ' The two texture names are escaped before the statement is built, so the
            ' concatenation below only places them between quotes.
            Dim new_USDA_Texture As String = ConvertEscapeSequences(isSVCloud, oneClassification.USDA_Texture)
            Dim new_USCS_Texture As String = ConvertEscapeSequences(isSVCloud, oneClassification.USCS_Texture)
            ' Flag columns pass through CInt; a VB Boolean becomes -1 for True and 0 for False.
            ' AASHTO_GroupIndex is placed unquoted, so it is stored as a number.
            sqlQuery = "REPLACE INTO SV5_Classification (SoilGUID, Soil_Id,USDA_Texture,USCS_Texture,USDA_Classified,USCS_Classified,Plastic_Limit,Liquid_Limit,Plasticity_Index,User_Defined,AASHTO_Texture,AASHTO_Classified,AASHTO_GroupIndex,AASHTO_SoilGroup ) " _
                       & "VALUES (" & ConvertGUIDToSql(oneClassification.SoilGUID, isSVCloud) & ", '" & ConvertEscapeSequences(isSVCloud, oneClassification.SoilID) &
                       "', '" & new_USDA_Texture & "', '" & new_USCS_Texture &
                       "', " & CInt(oneClassification.USDA_Classified) & ", " & CInt(oneClassification.USCS_Classified) & ", " & ConvertDoubleToString(oneClassification.Plastic_Limit) & ", " & ConvertDoubleToString(oneClassification.Liquid_Limit) &
                       ", " & ConvertDoubleToString(oneClassification.Plasticity_Index) & ", " & CInt(oneClassification.User_Defined) & ", '" & ConvertEscapeSequences(isSVCloud, oneClassification.AASHTO_Texture) & "', " & CInt(oneClassification.AASHTO_Classified) & ", " & oneClassification.AASHTO_GroupIndex & ", '" & ConvertEscapeSequences(isSVCloud, oneClassification.AASHTO_SoilGroup) & "' );"
            Return sqlQuery
        End Function

        ''' <summary>
        ''' Creates the sql for inserting the bitumen of a selected bitumen.
        ''' </summary>
        ''' <param name="oneBitumen">The bitumen to be inserted.</param>
        ''' <param name="isSVCloud">Determines if being called for SVCloud.</param>
        Public Shared Function insertBitumen(oneBitumen As SVSFEModels.Materials.Bitumen, isSVCloud As Boolean) As String
            ' Stays "" when oneBitumen is Nothing, so nothing runs for a soil without bitumen
            ' data.
            Dim rtnValue As String = ""
            If oneBitumen IsNot Nothing Then
                ' Maps each column name to a ready SQL literal: text is quoted here, and GUIDs
                ' come from ConvertGUIDToSql. DBController.ReplaceSQLCreator then builds the
                ' statement for SV5_Bitumen. Adding the same key twice would throw
                ' ArgumentException.
                Dim sqlDictionary As New Dictionary(Of String, String)
                sqlDictionary.Add("SoilGUID", ConvertGUIDToSql(oneBitumen.SoilGUID, isSVCloud))
                sqlDictionary.Add("Soil_Id", "'" + ConvertEscapeSequences(isSVCloud, oneBitumen.SoilID) + "'")
                sqlDictionary.Add("BitumenContent", ConvertDoubleToString(oneBitumen.BitumenContent))
                sqlDictionary.Add("FineContent", ConvertDoubleToString(oneBitumen.FineContent))
                sqlDictionary.Add("SandContent" & vbTab, ConvertDoubleToString(oneBitumen.SandContent))
                sqlDictionary.Add("SandFineRatio", ConvertDoubleToString(oneBitumen.SandFineRatio))
                sqlDictionary.Add("FineWaterRatio", ConvertDoubleToString(oneBitumen.FineWaterRatio))
                sqlDictionary.Add("FineBitumenContent", ConvertDoubleToString(oneBitumen.FineBitumenContent))
                sqlDictionary.Add("SpecificGravitySand", ConvertDoubleToString(oneBitumen.SpecificGravitySand))
                sqlDictionary.Add("SpecificGravityFine", ConvertDoubleToString(oneBitumen.SpecificGravityFine))
                sqlDictionary.Add("SpecificGravityBitumen", ConvertDoubleToString(oneBitumen.SpecificGravityBitumen))
                sqlDictionary.Add("TotalMass", ConvertDoubleToString(oneBitumen.TotalMass))
                ' Each is-flag is turned into an integer string, so True is stored as "-1" and
                ' False as "0".
                sqlDictionary.Add("isTailings", CInt(oneBitumen.isTailings).ToString())
                sqlDictionary.Add("isBitumenContent", CInt(oneBitumen.isBitumenContent).ToString())
                sqlDictionary.Add("isFineContent", CInt(oneBitumen.isFineContent).ToString())
                sqlDictionary.Add("isSandContent", CInt(oneBitumen.isSandContent).ToString())
                sqlDictionary.Add("isSandFineRatio", CInt(oneBitumen.isSandFineRatio).ToString())
                sqlDictionary.Add("isFineWaterRatio", CInt(oneBitumen.isFineWaterRatio).ToString())
                sqlDictionary.Add("isFineBitumenContent", CInt(oneBitumen.isFineBitumenContent).ToString())
                sqlDictionary.Add("isSpecificGravitySand", CInt(oneBitumen.isSpecificGravitySand).ToString())
                sqlDictionary.Add("isSpecificGravityFine", CInt(oneBitumen.isSpecificGravityFine).ToString())
                sqlDictionary.Add("isSpecificGravityBitumen", CInt(oneBitumen.isSpecificGravityBitumen).ToString())
                sqlDictionary.Add("isTotalMass", CInt(oneBitumen.isTotalMass).ToString())

                ' Only the table name and the column/value pairs are passed, so the column list
                ' and value order come from the dictionary contents.
                rtnValue = DBController.ReplaceSQLCreator("SV5_Bitumen", sqlDictionary)
            End If

            Return rtnValue
        End Function

        ''' <summary>
        ''' sID is placed into the WHERE clause unquoted, so the caller must pass a valid SQL
        ''' literal. For example, a numeric id such as 12 gives "WHERE Soil_Id = 12".
        ''' </summary>
        Public Shared Function getGrainsize(sID As String) As String
            Dim sqlQuery As String
            sqlQuery = "SELECT * " & " FROM SV5_GrainsizeDistribution" & " WHERE Soil_Id = " & sID & ";"
            Return sqlQuery
        End Function

        ''' <summary>
        ''' The GUID overload finds the header row by SoilGUID and uses ConvertGUIDToSql in
        ''' non-cloud mode.
        ''' </summary>
        Public Shared Function getGrainsize(sGuid As Guid) As String
            Dim sqlQuery As String
            sqlQuery = "SELECT * " & " FROM SV5_GrainsizeDistribution" & " WHERE SoilGUID = " & ConvertGUIDToSql(sGuid, False) & ";"
            Return sqlQuery
        End Function

        Public Shared Function getGrainsizeData(sGuid As Guid, isSVCloud As Boolean) As String
            Dim sqlQuery As String
            ' Rows with a negative diameter or negative percent passing are left out. The rest are
            ' grouped by DataType, and each group lists its largest particles first.
            sqlQuery = "SELECT * " & " FROM SV5_GrainsizeData" & " WHERE SoilGUID = " & ConvertGUIDToSql(sGuid, isSVCloud) & " and Particle_Diameter >= 0 and Percent_Passing >= 0 ORDER BY DataType, Particle_Diameter DESC;"
            Return sqlQuery
        End Function

        Public Shared Function getTexture() As String
            Dim sqlQuery As String
            ' Lists every texture in id order and reads the same four columns that insertTexture
            ' writes.
            sqlQuery = "SELECT Texture_id,System,Texture,Abbreviation" & " FROM SV5_textures" & " ORDER BY Texture_id ;"
            Return sqlQuery
        End Function

        Public Shared Function getClassification(sGUID As Guid) As String
            Dim sqlQuery As String
            ' Only the classification columns are selected. SoilGUID and Soil_Id are not returned,
            ' so the reader must already know which soil it asked for.
            sqlQuery = "SELECT c.USDA_Texture " &
                        ",c.USCS_Texture " &
                        ",c.USDA_Classified " &
                        ",c.USCS_Classified " &
                        ",c.Plastic_Limit " &
                        ",c.Liquid_Limit " &
                        ", c.Plasticity_Index" &
                        ",c.User_Defined" &
                        ",c.AASHTO_Texture" &
                        ",c.AASHTO_Classified" &
                        ",c.AASHTO_GroupIndex" &
                        ",c.AASHTO_SoilGroup " &
                        " FROM SV5_Classification c" &
                        " WHERE c.[SoilGUID] = " & ConvertGUIDToSql(sGUID, False) & ";"

            Return sqlQuery
        End Function

        Public Shared Function getBitumen(sGUID As Guid) As String
            Dim sqlQuery As String
            ' The b alias only qualifies SoilGUID; SELECT * returns all SV5_Bitumen columns.
            sqlQuery = "SELECT * FROM SV5_Bitumen b WHERE b.SoilGUID = " & ConvertGUIDToSql(sGUID, False) & ";"
            Return sqlQuery
        End Function

        Public Shared Function DeleteGSdataSet(sGuid As Guid, isSVCloud As Boolean) As String
            Dim sqlQuery As String

            ' IN with a single GUID matches the same rows as =. This removes every grain-size
            ' point of the soil, which lets a full point set be written again with ReplaceGSdata.
            sqlQuery = "DELETE FROM SV5_GrainsizeData WHERE SoilGUID in (" & ConvertGUIDToSql(sGuid, isSVCloud) & ");"
            Return sqlQuery
        End Function

        Public Shared Function ReplaceGSdata(newGSData As SVSFEModels.Materials.GrainsizeData, isSVCloud As Boolean) As String
            Dim sqlQuery As String
            ' Numeric values are written between quotes, so they reach SQLite as text literals,
            ' and the column type decides how they are stored. DataType is placed as it is,
            ' without escaping.
            sqlQuery = "REPLACE INTO SV5_GrainsizeData" &
            " (SoilGUID,Soil_Id,Sieve_No,Particle_Diameter,Percent_Passing,Weight_Retained,Cumulative_Weight,DataType)" &
            " VALUES (" & ConvertGUIDToSql(newGSData.SoilGUID, isSVCloud) & ",'" & ConvertEscapeSequences(isSVCloud, newGSData.SoilID.ToString()) & "','" & ConvertEscapeSequences(isSVCloud, newGSData.SieveNo) &
            "','" & ConvertDoubleToString(newGSData.ParticleDiameter) & "','" & ConvertDoubleToString(newGSData.PercentPassing) & "','" & ConvertDoubleToString(newGSData.WeightRetained) & "','" & ConvertDoubleToString(newGSData.CumulativeWeight) & "','" & newGSData.DataType & "');"
            Return sqlQuery
        End Function

        Public Shared Function setHasGSdis(sGuid As Guid, hasValue As Boolean) As String
            Dim sqlQuery As String
            ' The flag is stored with CInt, so setHasGSdis(g, True) gives "SET Grainsize = -1" and
            ' False gives 0.
            sqlQuery = "UPDATE SV5_soilsampleinfo SET Grainsize = " & CInt(hasValue) &
               " where Soil_GUID = " & ConvertGUIDToSql(sGuid, False) & ";"
            Return sqlQuery
        End Function

        Public Shared Function setHasVolumeMass(sGuid As Guid, hasValue As Boolean) As String
            Dim sqlQuery As String
            ' Same pattern as setHasGSdis, for the VolumeMass flag column.
            sqlQuery = "UPDATE SV5_soilsampleinfo SET VolumeMass = " & CInt(hasValue) &
               " where Soil_GUID = " & ConvertGUIDToSql(sGuid, False) & ";"
            Return sqlQuery
        End Function

        Public Shared Function getVolumeMass(sGuid As Guid) As String
            Dim sqlQuery As String
            ' Reads the single volume/mass row written by insertVolumeMass, matched by SoilGUID.
            sqlQuery = "SELECT * " & " FROM SV5_VolumeMass" & " WHERE SoilGUID = " & ConvertGUIDToSql(sGuid, False) & ";"
            Return sqlQuery
        End Function

        Public Shared Function getGuptaRegression() As String
            Dim sqlQuery As String
            ' Returns the regression coefficients a to e for each Matric_Potential, in ascending
            ' potential.
            sqlQuery = "SELECT G.[Matric_Potential] ,G.[a] ,G.[b] ,G.[c] ,G.[d] ,G.[e] " & " FROM SV5_Gupta_Regression g" & " ORDER BY G.[Matric_Potential] ;"
            Return sqlQuery
        End Function

        Public Shared Function DeleteVolumeMass(sGuid As Guid) As String
            Dim sqlQuery As String
            ' Each Delete* statement clears one per-soil table by GUID. The caller combines them
            ' to remove a soil's data; no statement deletes from more than one table.
            sqlQuery = "DELETE FROM SV5_VolumeMass WHERE SoilGUID =" & ConvertGUIDToSql(sGuid, False) & ";"
            Return sqlQuery
        End Function

        Public Shared Function DeleteClassification(sGuid As Guid) As String
            Dim sqlQuery As String
            sqlQuery = "DELETE FROM SV5_Classification WHERE SoilGUID =" & ConvertGUIDToSql(sGuid, False) & ";"
            Return sqlQuery
        End Function

        Public Shared Function DeleteGrainsize(sGUID As Guid) As String
            Dim sqlQuery As String
            sqlQuery = "DELETE FROM SV5_GrainsizeDistribution WHERE SoilGUID =" & ConvertGUIDToSql(sGUID, False) & ";"
            Return sqlQuery
        End Function

        Public Shared Function DeletePerm(sGUID As Guid) As String
            Dim sqlQuery As String
            sqlQuery = "DELETE FROM SV5_Permeability WHERE SoilGUID =" & ConvertGUIDToSql(sGUID, False) & ";"
            Return sqlQuery
        End Function

        Public Shared Function DeleteSatPerm(sGUID As Guid) As String
            Dim sqlQuery As String
            sqlQuery = "DELETE FROM SV5_Permeability_k WHERE SoilGUID =" & ConvertGUIDToSql(sGUID, False) & ";"
            Return sqlQuery
        End Function

        Public Shared Function DeleteSWCC(sGUID As Guid) As String
            Dim sqlQuery As String
            sqlQuery = "DELETE FROM SV5_SWCC WHERE SoilGUID =" & ConvertGUIDToSql(sGUID, False) & ";"
            Return sqlQuery
        End Function

        Public Shared Function DeleteSoilInfo(sGUID As Guid) As String
            Dim sqlQuery As String
            ' The sample header table keys on Soil_GUID, unlike the data tables, which use
            ' SoilGUID.
            sqlQuery = "DELETE FROM SV5_SoilSampleInfo WHERE Soil_GUID =" & ConvertGUIDToSql(sGUID, False) & ";"
            Return sqlQuery
        End Function

        Public Shared Function updateSoilModules(modules As String, sGUID As Guid) As String
            Dim sqlQuery As String

            ' Overwrites the whole Modules text; the old list is not merged with the new one.
            sqlQuery = "UPDATE SV5_soilsampleinfo SET " & " Modules = " & " '" & ConvertEscapeSequences(False, modules) & "'" &
              " WHERE Soil_GUID =" & ConvertGUIDToSql(sGUID, False) & " ; "
            Return sqlQuery
        End Function

        Public Shared Function updateMaterialHASH(hash As String, sGUID As Guid, isSVCloud As Boolean) As String
            Dim sqlQuery As String

            ' The hash is escaped and written with the same cloud mode as the GUID, so both match
            ' the target database.
            sqlQuery = "UPDATE SV5_soilsampleinfo SET " & " MaterialHASH = " & " '" & ConvertEscapeSequences(isSVCloud, hash) & "'" &
              " WHERE Soil_GUID =" & ConvertGUIDToSql(sGUID, isSVCloud) & " ; "
            Return sqlQuery
        End Function
        ''' <summary>
        ''' Returns Nothing rather than "" for a missing soil, unlike the insert methods.
        ''' SoilSettings_SVFlux must be set, because its MaterialType fills the Saturated column.
        ''' </summary>
        Public Shared Function updateSoilComponents(aSoil As SVSFEModels.Materials.OneSoil) As String
            Dim sqlQuery As String
            If aSoil Is Nothing Then
                sqlQuery = Nothing
            Else
                ' Soil_GUID is in the dictionary, so UpdateSQLCreator receives the key as one of
                ' the pairs. Each Has* flag is stored as -1 or 0 through CInt.
                Dim sqlDictionary As New Dictionary(Of String, String)
                sqlDictionary.Add("Soil_GUID", ConvertGUIDToSql(aSoil.SoilGUID, False))
                sqlDictionary.Add("Grainsize", CInt(aSoil.HasGrainsize).ToString())
                sqlDictionary.Add("VolumeMass", CInt(aSoil.HasVolumeMass).ToString())
                sqlDictionary.Add("Classification", CInt(aSoil.Classified).ToString())
                sqlDictionary.Add("SWCC", CInt(aSoil.HasSWCC).ToString())
                sqlDictionary.Add("Permeability", CInt(aSoil.HasPermeability).ToString())
                sqlDictionary.Add("Compression_Oedometer", CInt(aSoil.HasCompression).ToString())
                sqlDictionary.Add("kVoid", CInt(aSoil.HaskVoid).ToString())
                sqlDictionary.Add("Shrinkage", CInt(aSoil.HasShrinkage).ToString())
                sqlDictionary.Add("Saturated", CInt(aSoil.SoilSettings_SVFlux.MaterialType).ToString())
                sqlDictionary.Add("DirectShear", CInt(aSoil.HasDirectShear).ToString())
                sqlDictionary.Add("ShearTriaxial", CInt(aSoil.HasShearTriaxial).ToString())


                sqlQuery = DBController.UpdateSQLCreator("SV5_soilsampleinfo", sqlDictionary)
            End If
            Return sqlQuery
        End Function

        Public Shared Function AddOneRecentRecord(sGUID As Guid) As String
            Dim sqlQuery As String

            ' The timestamp uses a fixed-width, zero-padded format, so sorting RecentOpenTime as
            ' text matches time order, which GetRecentList and ClearOldRecentRecord rely on. Where
            ' SoilGUID is unique, REPLACE refreshes the time instead of adding a second row.
            sqlQuery = "REPLACE INTO SV5_RecentSoils " &
               " (SoilGUID, RecentOpenTime)" &
               " VALUES (" & ConvertGUIDToSql(sGUID, False) & ",'" & DateTime.Now.ToString("yyyy-MM-dd  HH:mm:ss.fff") & "');"

            Return sqlQuery

        End Function

        Public Shared Function GetRecentList() As String
            Dim sqlQuery As String

            ' The comma joins act as inner joins, so a recent soil whose sample info or project
            ' row is missing does not appear. At most 15 entries are returned, newest first.
            sqlQuery = "SELECT DISTINCT " &
                "SV5_SoilSampleInfo.Soil_GUID, " &
                "SV5_SoilSampleInfo.SoilID, " &
                "SV5_SoilSampleInfo.SoilName, " &
                "SV5_Projects.Project_ID," &
                "SV5_Projects.Project_Level " &
                "FROM SV5_SoilSampleInfo , " &
                "SV5_RecentSoils , " &
                "SV5_Projects WHERE " &
                "SV5_SoilSampleInfo.Soil_GUID = SV5_RecentSoils.SoilGUID " &
                "AND SV5_SoilSampleInfo.Project_GUID = SV5_Projects.Project_GUID " &
                "ORDER BY SV5_RecentSoils.RecentOpenTime DESC LIMIT 15;"

            Return sqlQuery

        End Function

        Public Shared Function ClearOldRecentRecord() As String
            Dim sqlQuery As String

            ' Keeps only the soils whose GUID is among the 30 newest RecentOpenTime rows and
            ' deletes all other entries. This is twice the 15 that GetRecentList shows.
            sqlQuery = "DELETE FROM SV5_RecentSoils " &
                "WHERE SV5_RecentSoils.SoilGUID NOT IN " _
                & " (SELECT DISTINCT SV5_RecentSoils.SoilGUID " _
                & "FROM SV5_RecentSoils ORDER BY SV5_RecentSoils.RecentOpenTime DESC LIMIT 30);"


            Return sqlQuery

        End Function

        Public Shared Function InsertOneStation(aStation As SV5OneStation, isSVCloud As Boolean) As String
            Dim sqlQuery As String

            ' Creates the station row with only its GUID and ID; UpdateOneStation fills the other
            ' columns.
            sqlQuery = "REPLACE INTO SV5_Stations " &
                " (Station_GUID,Station_Id)" &
                " VALUES (" & ConvertGUIDToSql(aStation.StationGUID, isSVCloud) & ", '" & ConvertEscapeSequences(isSVCloud, aStation.StationID) & "' );"
            Return sqlQuery
        End Function
        Public Shared Function UpdateOneStation(aStation As SV5OneStation, isSVCloud As Boolean) As String
            Dim sqlQuery As String
            ' UPDATE changes no row if the station does not exist yet, so InsertOneStation must
            ' run first for a new station. Both dates are written as yyyy-MM-dd HH:mm:ss text, and
            ' StationType is stored as an integer.
            sqlQuery = "UPDATE SV5_Stations SET Station_X = " & ConvertDoubleToString(aStation.Station_X) & ", Station_Y = " & ConvertDoubleToString(aStation.Station_Y) & ", Station_Elevation = " &
                ConvertDoubleToString(aStation.Station_Elevation) & ", Station_TOC = " & ConvertDoubleToString(aStation.Station_TOC) & ", Station_Total_Depth = " & ConvertDoubleToString(aStation.Station_Total_Depth) &
                ", Station_Type = " & CInt(aStation.StationType) & ", Station_DepthToBedrock = " & ConvertDoubleToString(aStation.Station_DepthToBedrock) & ", Station_pda_guide = '" & ConvertEscapeSequences(isSVCloud, aStation.Station_pda_guide) &
                "', Station_user_stamp = '" & aStation.Station_user_stamp.ToString("yyyy-MM-dd HH:mm:ss") & "', Station_photo = '" & ConvertEscapeSequences(isSVCloud, aStation.Station_photo) &
                "', Station_purpose = '" & ConvertEscapeSequences(isSVCloud, aStation.Station_purpose) & "', Station_location_name = '" & ConvertEscapeSequences(isSVCloud, aStation.Station_location_name) &
                "', Station_location_description = '" & ConvertEscapeSequences(isSVCloud, aStation.Station_location_description) & "', Station_well_owner = '" & ConvertEscapeSequences(isSVCloud, aStation.Station_well_owner) &
                "', Station_Address = '" & ConvertEscapeSequences(isSVCloud, aStation.Station_Address) & "', Station_city = '" & ConvertEscapeSequences(isSVCloud, aStation.Station_city) & "', Station_Country = '" & ConvertEscapeSequences(isSVCloud, aStation.Station_Country) & "', Station_province = '" &
                ConvertEscapeSequences(isSVCloud, aStation.Station_province) & "', Station_zip = '" & ConvertEscapeSequences(isSVCloud, aStation.Station_zip) & "', Station_Installation_Date = '" & aStation.Station_Installation_Date.ToString("yyyy-MM-dd HH:mm:ss") &
                "', Station_status = '" & ConvertEscapeSequences(isSVCloud, aStation.Station_status) & "'  WHERE Station_GUID=" & ConvertGUIDToSql(aStation.StationGUID, isSVCloud) & "; "

            Return sqlQuery
        End Function

        Public Shared Function GetOneStation(sGUID As Guid) As String
            Dim sqlQuery As String
            ' The selected columns are the ones SV5OneStation.LoadFromDB reads by name, so
            ' renaming one here requires the same change there.
            sqlQuery = "SELECT DISTINCT " &
                "SV5_Stations.Station_GUID, " &
                "SV5_Stations.Station_Id, " &
                "SV5_Stations.Station_X, " &
                "SV5_Stations.Station_Y, " &
                "SV5_Stations.Station_Elevation, " &
                "SV5_Stations.Station_TOC, " &
                "SV5_Stations.Station_Total_Depth, " &
                "SV5_Stations.Station_Type, " &
                "SV5_Stations.Station_DepthToBedrock, " &
                "SV5_Stations.Station_pda_guide, " &
                "SV5_Stations.Station_user_stamp, " &
                "SV5_Stations.Station_photo, " &
                "SV5_Stations.Station_purpose, " &
                "SV5_Stations.Station_location_name, " &
                "SV5_Stations.Station_location_description, " &
                "SV5_Stations.Station_well_owner, " &
                "SV5_Stations.Station_Address, " &
                "SV5_Stations.Station_city, " &
                "SV5_Stations.Station_Country, " &
                "SV5_Stations.Station_province, " &
                "SV5_Stations.Station_zip, " &
                "SV5_Stations.Station_Installation_Date, " &
                "SV5_Stations.Station_status " &
                "FROM " &
                "SV5_Stations " &
                "WHERE " &
                "SV5_Stations.Station_GUID = " & ConvertGUIDToSql(sGUID, False) & ";"

            Return sqlQuery
        End Function

        Public Shared Function GetStationList() As String
            Dim sqlQuery As String
            ' Newest stations first, ordered by Station_user_stamp; only the GUID and ID are
            ' returned, for listing.
            sqlQuery = "SELECT DISTINCT " &
                    "SV5_Stations.Station_GUID," &
                    "SV5_Stations.Station_Id " &
                    "FROM " & "SV5_Stations" & " " &
                    "ORDER BY SV5_Stations.Station_user_stamp DESC;"

            Return sqlQuery
        End Function

        Public Shared Function InsertSWCC(aSoil As SVSFEModels.Materials.OneSoil, isSVCloud As Boolean) As String
            Dim sqlQuery As String
            ' Creates only the key row of a soil's SWCC record; no curve data is written here.
            sqlQuery = "REPLACE INTO SV5_SWCC " &
            " (SoilGUID, Soil_Id )" & " VALUES (" & ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) &
            ", '" & ConvertEscapeSequences(isSVCloud, aSoil.SoilID) & "');"
            Return sqlQuery
        End Function

    End Class
End Namespace
