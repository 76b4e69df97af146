' Builds SQL text for reading and writing a soil's saturated and unsaturated permeability
' settings, its permeability and oedometer lab points, and its compression-model parameters. Every
' method is shared and only returns a string, so the caller must run the statement itself. Values
' come off a OneSoil and its settings objects: enums are stored as integer codes, doubles go
' through ConvertDoubleToString, and rows are matched on the soil GUID in whatever form
' ConvertGUIDToSql gives for the isSVCloud flag. Each lab point table has a count, a sorted
' select, a delete of all rows for one soil, and a single-row insert, so rewriting a set takes one
' delete plus one insert per point.
Imports System.Data.Common
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous
Imports SYMENIA.RenleLor5.DBController
Imports System.Data.SQLite
Imports SYMENIA.SYMENIAUtilities


Namespace RenleLor5
Partial Public Class SQLprovider
    ''' <summary>
    ''' Writes the saturated-conductivity row of a soil. Text fields go between single quotes after
    ''' passing through ConvertEscapeSequences with the isSVCloud flag. The test date is written as
    ''' a quoted year-month-day hours:minutes:seconds string. ksat_Method holds the integer code of
    ''' SatKMethod, and Laboratory_ksat comes from SoilSettings_SVFlux.ksatUser rather than from
    ''' SeepSaturatedK, so both settings objects must be filled before calling. Being an UPDATE, it
    ''' changes nothing when SV5_Permeability_k has no row for the GUID, so the row has to exist
    ''' first.
    ''' </summary>
    Public Overloads Shared Function UpdatedSaturatedKsat(aSoil As OneSoil, isSVCloud As Boolean) As String
        ' The statement is one concatenated literal, so every comma, quote and column name is
        ' spelled out inline. Adding a column means inserting both its ", name = " fragment and
        ' its value in the right place, or the SQL breaks.
        Return "UPDATE SV5_Permeability_k SET ksat_Test_Method = '" &
        ConvertEscapeSequences(isSVCloud, aSoil.SeepSaturatedK.ksat_Test_Method) & "',ksat_Technician = '" &
        ConvertEscapeSequences(isSVCloud, aSoil.SeepSaturatedK.ksat_Technician) & "',ksat_Lab_Name = '" &
        ConvertEscapeSequences(isSVCloud, aSoil.SeepSaturatedK.ksat_Lab_Name) & "',ksat_Lab_Location = '" &
        ConvertEscapeSequences(isSVCloud, aSoil.SeepSaturatedK.ksat_Lab_Location) & "',ksat_Lab_Notes = '" &
        ConvertEscapeSequences(isSVCloud, aSoil.SeepSaturatedK.ksat_Lab_Notes) & "',ksat_Test_Date = '" & aSoil.SeepSaturatedK.ksat_Test_Date.ToString("yyyy-MM-dd HH:mm:ss") & "',ksat_Method = " &
        CInt(aSoil.SoilSettings_SVFlux.SatKMethod) & ",Laboratory_ksat = " &
        ConvertDoubleToString(aSoil.SoilSettings_SVFlux.ksatUser) & ",Inverse_ksat = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Inverse_ksat) & ",Air_Entry_ksat = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Air_Entry_ksat) & ",Hazens_Constant = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Hazens_Constant) & ",Hazens_ksat = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Hazens_ksat) & ",Kozeny_Constant = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Kozeny_Constant) & ",Kozeny_Carman_ksat = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Kozeny_Carman_ksat) & ",Rawls_1983_ksat = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Rawls_1983_ksat) & ",Rawls_1993_ksat = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Rawls_1993_ksat) & ",Slichter_ksat = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Slichter_ksat) & ",Terzaghi_ksat = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Terzaghi_ksat) & ",Kozeny_ksat = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Kozeny_ksat) & ",USBR_ksat = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.USBR_ksat) & ",Beyer_ksat = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Beyer_ksat) & ",Kruger_ksat = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Kruger_ksat) & ",Zamarin_ksat = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Zamarin_ksat) & ",Perm_Stress_State = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.Perm_Stress_State) & ",FairHatch_ksat = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.FairHatch_ksat) & ",FairHatch_SandShapeF = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.FairHatch_SandShapeF) & ",k_NAVFAC = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.k_NAVFAC) & ",k_Chapuis = " &
        ConvertDoubleToString(aSoil.SeepSaturatedK.k_Chapuis) & " WHERE SoilGUID=" &
        ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' Reads back the columns written by UpdatedSaturatedKsat, in the order listed here. Any reader
    ''' that takes fields by position depends on that order. The GUID is always formatted with
    ''' isSVCloud set to False.
    ''' </summary>
    Public Overloads Shared Function GetSaturatedPermeability(sGUID As Guid) As String
        Return "SELECT k.[ksat_Test_Method] ,k.[ksat_Technician] ,k.[ksat_Lab_Name] ,k.[ksat_Lab_Location] ,k.[ksat_Lab_Notes] ,k.[ksat_Test_Date] ,k.[ksat_Method] ,k.[Laboratory_ksat],k.[Inverse_ksat],k.[Air_Entry_ksat] ,k.[Hazens_Constant] ,k.[Hazens_ksat] ,k.[Kozeny_Constant] ,k.[Kozeny_Carman_ksat] ,k.[Rawls_1983_ksat] ,k.[Rawls_1993_ksat] ,k.[Slichter_ksat] ,k.[Terzaghi_ksat] ,k.[Kozeny_ksat] ,k.[USBR_ksat] ,k.[Beyer_ksat] ,k.[Kruger_ksat] ,k.[Zamarin_ksat] ,k.[Perm_Stress_State] ,k.[FairHatch_ksat] ,k.[FairHatch_SandShapeF] ,k.[k_NAVFAC] ,k.[k_Chapuis]  FROM SV5_Permeability_k k WHERE k.[SoilGUID] = " & ConvertGUIDToSql(sGUID, False) & ";"
    End Function


    ''' <summary>
    ''' Returns a single row whose column is aliased Count, holding the number of lab permeability
    ''' points stored for the soil. It yields 0 when there are none.
    ''' </summary>
    Public Shared Function countKsatPoint(ByVal sGUID As Guid) As String
        Return "SELECT count(SoilGUID) as Count FROM SV5_Permeability_Lab_Experimental WHERE SoilGUID = " & ConvertGUIDToSql(sGUID, False) & ";"
    End Function

    ''' <summary>
    ''' Returns suction/conductivity pairs sorted by ascending suction. A caller building a curve
    ''' from the rows gets them already ordered.
    ''' </summary>
    Public Shared Function getPermLabData(ByVal sGUID As System.Guid, isSVCloud As Boolean) As String
        Return "SELECT s.hydeSuction ,s.hydeConductivity  FROM SV5_Permeability_Lab_Experimental s WHERE s.SoilGUID = " & ConvertGUIDToSql(sGUID, isSVCloud) & " ORDER BY  s.hydeSuction;"
    End Function

    ''' <summary>
    ''' Removes every lab permeability point of the soil. The IN list holds only the one GUID, so it
    ''' behaves like an equality test.
    ''' </summary>
    Public Shared Function DeletePermLabDataSet(ByVal sGuid As Guid, ByVal isSVCloud As Boolean) As String
        Return "DELETE FROM SV5_Permeability_Lab_Experimental WHERE SoilGUID in (" & ConvertGUIDToSql(sGuid, isSVCloud) & ");"
    End Function

    ''' <summary>
    ''' Adds one lab point. Single quotes in the soil id are doubled so the id stays inside its SQL
    ''' string literal. For example, O'Neil becomes 'O''Neil'. Su is stored as hydeSuction and Cd as
    ''' hydeConductivity.
    ''' </summary>
    Public Shared Function insertPermLabData(ByVal sGUID As Guid, ByVal sID As String, Su As Double, Cd As Double, isSVCloud As Boolean) As String
        Return "INSERT INTO SV5_Permeability_Lab_Experimental(SoilGUID, Soil_Id, hydeSuction, hydeConductivity) VALUES(" & ConvertGUIDToSql(sGUID, isSVCloud) & ", '" & Replace(sID, "'", "''") & "', " & ConvertDoubleToString(Su) & ", " & ConvertDoubleToString(Cd) & " );"
    End Function

    ''' <summary>
    ''' Uses SQLite's REPLACE INTO. When the new row clashes with a unique or primary key, the old
    ''' row is deleted and a fresh one inserted, and every column not listed here falls back to its
    ''' default. If this runs after the UpdatePerm* statements below, their stored values can be
    ''' lost. Permeability_Method holds the integer code of permMethod.
    ''' </summary>
    Public Shared Function InsertUnSaturatedKsat(aSoil As OneSoil, ByVal isSVCloud As Boolean) As String
        Return "REPLACE INTO SV5_Permeability (SoilGUID, Soil_Id, Permeability_Method) VALUES (" & ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ", '" & Replace(aSoil.SoilID, "'", "''") & "'," & CInt(aSoil.SoilSettings_SVFlux.permMethod) & ");"
    End Function

    ''' <summary>
    ''' Each UpdatePerm* method writes the columns of one unsaturated conductivity model into the
    ''' existing SV5_Permeability row of the soil. They only update and never insert, so the row
    ''' from InsertUnSaturatedKsat must already be there. This one stores the Peltatra model.
    ''' </summary>
    Public Shared Function UpdatePermFX(aSoil As OneSoil, isSVCloud As Boolean) As String
        Return "UPDATE SV5_Permeability SET Peltatra_Linked_ksat = " & CInt(aSoil.SoilSettings_SVFlux.SatConductivityMethod) & ",Peltatra_Predicted = " & CInt(aSoil.SeepPermeabilityFX.Predicted) & ",Peltatra_Drying_Error = " & ConvertDoubleToString(aSoil.SeepPermeabilityFX.Error) & " WHERE SoilGUID=" & ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' Campbell_Linked_ksat takes the same SatConductivityMethod code that every other
    ''' *_Linked_ksat column receives. All models therefore record one shared link choice at the
    ''' moment they are saved.
    ''' </summary>
    Public Shared Function UpdatePermCamp(aSoil As OneSoil, isSVCloud As Boolean) As String
        Return "UPDATE SV5_Permeability SET Campbell_Linked_ksat = " & CInt(aSoil.SoilSettings_SVFlux.SatConductivityMethod) & ",Campbell_p = " & ConvertDoubleToString(aSoil.SeepPermeabilityCamp.p) & ",Campbell_Predicted = " & CInt(aSoil.SeepPermeabilityCamp.Predicted) & ",Campbell_Error = " & ConvertDoubleToString(aSoil.SeepPermeabilityCamp.Error) & " WHERE SoilGUID=" & ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ";"
    End Function
    ''' <summary>
    ''' Besides the fit values, MCampbell_Source stores the integer code of swccMethod and
    ''' MCampbell_ksat_min stores kmin of the modified Campbell model.
    ''' </summary>
    Public Shared Function UpdatePermMCamp(aSoil As OneSoil, isSVCloud As Boolean) As String
        Return "UPDATE SV5_Permeability SET MCampbell_Linked_ksat = " & CInt(aSoil.SoilSettings_SVFlux.SatConductivityMethod) & ",MCampbell_p = " & ConvertDoubleToString(aSoil.SeepPermeabilityMcamp.p) & ",MCampbell_Predicted = " & CInt(aSoil.SeepPermeabilityMcamp.Predicted) & ",MCampbell_Source = " & CInt(aSoil.SoilSettings_SVFlux.swccMethod) & ",MCampbell_ksat_min = " & ConvertDoubleToString(aSoil.SeepPermeabilityMcamp.kmin) & ",MCampbell_Error = " & ConvertDoubleToString(aSoil.SeepPermeabilityMcamp.Error) & " WHERE SoilGUID=" & ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ";"
    End Function
    ''' <summary>
    ''' Stores the van Genuchten link code, prediction flag and fit error.
    ''' </summary>
    Public Shared Function UpdatePermVG(aSoil As OneSoil, isSVCloud As Boolean) As String
        Return "UPDATE SV5_Permeability SET van_Genuchten_Linked_ksat = " & CInt(aSoil.SoilSettings_SVFlux.SatConductivityMethod) & ",van_Genuchten_Predicted = " & CInt(aSoil.SeepPermeabilityVG.Predicted) & ",van_Genuchten_Error = " & ConvertDoubleToString(aSoil.SeepPermeabilityVG.Error) & " WHERE SoilGUID=" & ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ";"
    End Function
    ''' <summary>
    ''' Writes only the slope, minimum conductivity and apply-minimum flag. Unlike the other models,
    ''' it records no linked ksat code and no error.
    ''' </summary>
    Public Shared Function UpdatePermF2P(aSoil As OneSoil, isSVCloud As Boolean) As String
        Return "UPDATE SV5_Permeability SET F2P_Slope = " & ConvertDoubleToString(aSoil.SeepPermeabilityF2PM.slope) & ",F2P_Kmin = " & ConvertDoubleToString(aSoil.SeepPermeabilityF2PM.kmin) & ",F2P_ApplyKmin = " & CInt(aSoil.SeepPermeabilityF2PM.applyKmin) & " WHERE SoilGUID=" & ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' Stores the Brooks and Corey values under the Corey_ column prefix.
    ''' </summary>
    Public Shared Function UpdatePermBC(aSoil As OneSoil, isSVCloud As Boolean) As String
        Return "UPDATE SV5_Permeability SET Corey_Linked_ksat = " & CInt(aSoil.SoilSettings_SVFlux.SatConductivityMethod) & ",Corey_Predicted = " & CInt(aSoil.SeepPermeabilityBC.Predicted) & ",Corey_Error = " & ConvertDoubleToString(aSoil.SeepPermeabilityBC.Error) & " WHERE SoilGUID=" & ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' Writes the Gardner parameters aga and nga. The model's Predicted value is written to the
    ''' Gardner_Fit column, and its error to Gardner_Permeability_Error.
    ''' </summary>
    Public Shared Function UpdatePermG(aSoil As OneSoil, isSVCloud As Boolean) As String
        Return "UPDATE SV5_Permeability SET aga = " & ConvertDoubleToString(aSoil.SeepPermeabilityG.aga) & ",nga = " & ConvertDoubleToString(aSoil.SeepPermeabilityG.nga) & ",Gardner_Linked_ksat = " & CInt(aSoil.SoilSettings_SVFlux.SatConductivityMethod) & ",Gardner_Fit = " & CInt(aSoil.SeepPermeabilityG.Predicted) & ",Gardner_Permeability_Error = " & ConvertDoubleToString(aSoil.SeepPermeabilityG.Error) & " WHERE SoilGUID=" & ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' Stores the Kunze link code, prediction flag and fit error.
    ''' </summary>
    Public Shared Function UpdatePermKunze(aSoil As OneSoil, isSVCloud As Boolean) As String
        Return "UPDATE SV5_Permeability SET Kunze_Linked_ksat = " & CInt(aSoil.SoilSettings_SVFlux.SatConductivityMethod) & ",Kunze_Predicted = " & CInt(aSoil.SeepPermeabilityKunze.Predicted) & ",Kunze_Error = " & ConvertDoubleToString(aSoil.SeepPermeabilityKunze.Error) & " WHERE SoilGUID=" & ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ";"
    End Function
    ''' <summary>
    ''' Stores the Mualem link code, prediction flag and fit error.
    ''' </summary>
    Public Shared Function UpdatePermM(aSoil As OneSoil, isSVCloud As Boolean) As String
        Return "UPDATE SV5_Permeability SET Mualem_Linked_ksat = " & CInt(aSoil.SoilSettings_SVFlux.SatConductivityMethod) & ",Mualem_Predicted = " & CInt(aSoil.SeepPermeabilityM.Predicted) & ",Mualem_Error = " & ConvertDoubleToString(aSoil.SeepPermeabilityM.Error) & " WHERE SoilGUID=" & ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ";"
    End Function
    ''' <summary>
    ''' Like the modified Campbell method, Leong_Source stores the swccMethod code alongside p, the
    ''' prediction flag and the error.
    ''' </summary>
    Public Shared Function UpdatePermLeong(aSoil As OneSoil, isSVCloud As Boolean) As String
        Return "UPDATE SV5_Permeability SET Leong_Linked_ksat = " & CInt(aSoil.SoilSettings_SVFlux.SatConductivityMethod) & ",Leong_p = " & ConvertDoubleToString(aSoil.SeepPermeabilityLeong.p) & ",Leong_Predicted = " & CInt(aSoil.SeepPermeabilityLeong.Predicted) & ",Leong_Source = " & CInt(aSoil.SoilSettings_SVFlux.swccMethod) & ",Leong_Error = " & ConvertDoubleToString(aSoil.SeepPermeabilityLeong.Error) & " WHERE SoilGUID=" & ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' Reads the permeability method and every model column in one row, in the order listed. This
    ''' list includes Gardner_Selected_Kset_Method, which none of the methods here write. The GUID
    ''' is formatted with isSVCloud set to False.
    ''' </summary>
    Public Shared Function GetUnSaturatedPermeability(sGUID As Guid) As String
        Return "SELECT p.[Permeability_Method], p.[Peltatra_Linked_ksat], p.[Peltatra_Predicted], p.[Peltatra_Drying_Error], p.[Campbell_Linked_ksat], p.[Campbell_p], p.[Campbell_Predicted], p.[Campbell_Error], p.[MCampbell_Linked_ksat], p.[MCampbell_p], p.[MCampbell_Predicted], p.[MCampbell_Error], p.[MCampbell_Source], p.[MCampbell_ksat_min], p.[van_Genuchten_Linked_ksat], p.[van_Genuchten_Predicted], p.[van_Genuchten_Error], p.[Corey_Linked_ksat], p.[Corey_Predicted], p.[Corey_Error], p.[aga], p.[nga], p.[Gardner_Selected_Kset_Method], p.[Gardner_Linked_ksat], p.[Gardner_Fit], p.[Gardner_Permeability_Error], p.[Kunze_Linked_ksat], p.[Kunze_Predicted], p.[Kunze_Error], p.[Mualem_Linked_ksat], p.[Mualem_Predicted], p.[Mualem_Error], p.[Leong_Linked_ksat], p.[Leong_p], p.[Leong_Predicted], p.[Leong_Error], p.[F2P_Slope], p.[F2P_Kmin], p.[F2P_ApplyKmin], p.[Leong_Source] FROM SV5_Permeability p WHERE p.[SoilGUID] = " & ConvertGUIDToSql(sGUID, False) & ";"
    End Function

    ''' <summary>
    ''' Uses SELECT *, so column order follows the SV5_Compression table definition rather than a
    ''' fixed list.
    ''' </summary>
    Public Shared Function GetOneCompression(sGUID As System.Guid) As String
        Return "SELECT * FROM SV5_Compression WHERE SV5_Compression.SoilGUID = " & ConvertGUIDToSql(sGUID, False) & ";"
    End Function

    ''' <summary>
    ''' The compression Update* methods return Nothing when the soil, its Compression object or the
    ''' needed settings object is Nothing, so callers must check before running the result. Each
    ''' method fills a dictionary of column name to SQL-formatted value and passes it with the table
    ''' name to UpdateSQLCreator. This one covers the two-slope fit.
    ''' </summary>
    Public Shared Function UpdateTwoSlope(oneSoil As OneSoil, isSVCloud As Boolean) As String
        If oneSoil Is Nothing Then Return Nothing
        If oneSoil.Compression Is Nothing Then Return Nothing
        If oneSoil.SoilSettings_SVSolid Is Nothing Then Return Nothing
        If oneSoil.SoilSettings_SD_NE Is Nothing Then Return Nothing
        ' Dictionary.Add throws ArgumentException when a key repeats, so each column name may be
        ' added only once.
        Dim aDictionary As New Dictionary(Of String, String)
        ' The GUID comes from Compression.SoilGUID, not from oneSoil.SoilGUID, so the Compression
        ' object must carry the correct soil id.
        aDictionary.Add("SoilGUID", ConvertGUIDToSql(oneSoil.Compression.SoilGUID, isSVCloud))
        ' Poisson's ratio is read from the SVSolid settings, while the remaining values come from
        ' SoilSettings_SD_NE.
        aDictionary.Add("Poissons_Ratio", ConvertDoubleToString(oneSoil.SoilSettings_SVSolid.PoissonRatio))
        aDictionary.Add("Compression_Index", ConvertDoubleToString(oneSoil.SoilSettings_SD_NE.CompressionIndex))
        aDictionary.Add("Preconsolidation_Pressure", ConvertDoubleToString(oneSoil.SoilSettings_SD_NE.Preconsolidation_Pressure))
        aDictionary.Add("Swelling_Index", ConvertDoubleToString(oneSoil.SoilSettings_SD_NE.Swelling_Index))
        aDictionary.Add("Swelling_Pressure", ConvertDoubleToString(oneSoil.SoilSettings_SD_NE.Swelling_Pressure))
        aDictionary.Add("Maximum_Stress", ConvertDoubleToString(oneSoil.SoilSettings_SD_NE.Maximum_Stress))
        ' Enum and flag values are stored as their integer code in text form.
        aDictionary.Add("Two_Slope_Fit", CInt(oneSoil.SoilSettings_SD_NE.Two_Slope_Fit).ToString)
        aDictionary.Add("Two_Slope_Error", ConvertDoubleToString(oneSoil.SoilSettings_SD_NE.Two_Slope_Error))
        aDictionary.Add("Two_Slope_Source", CType(oneSoil.SoilSettings_SD_NE.Two_Slope_Source, Integer).ToString)
        ' The Two_Slope_Standard column is fed from Comp_Test_Method.
        aDictionary.Add("Two_Slope_Standard", CType(oneSoil.SoilSettings_SD_NE.Comp_Test_Method, Integer).ToString)
        aDictionary.Add("Rebound_Void_Ratio", ConvertDoubleToString(oneSoil.SoilSettings_SD_NE.Rebound_Void_Ratio))
        aDictionary.Add("Rebound_Preconsolidation_Pressure", ConvertDoubleToString(oneSoil.SoilSettings_SD_NE.Rebound_Preconsolidation_Pressure))
        aDictionary.Add("Rebound_Swelling_Index", ConvertDoubleToString(oneSoil.SoilSettings_SD_NE.ReboundSwellingIndex))
        aDictionary.Add("Rebound_Swelling_Pressure", ConvertDoubleToString(oneSoil.SoilSettings_SD_NE.Rebound_Swelling_Pressure))
        aDictionary.Add("Rebound_Fit", CInt(oneSoil.SoilSettings_SD_NE.Rebound_Fit).ToString)
        aDictionary.Add("Rebound_Error", ConvertDoubleToString(oneSoil.SoilSettings_SD_NE.Rebound_Error))
        Return UpdateSQLCreator("SV5_Compression", aDictionary)
    End Function

    ''' <summary>
    ''' Stores the four fitting parameters aco, nco, mco and hrco, plus the fit flag, error and
    ''' source code from SoilSettings_SD_FD.
    ''' </summary>
    Public Shared Function UpdatePeltatra(oneSoil As OneSoil, isSVCloud As Boolean) As String
        If oneSoil Is Nothing Then Return Nothing
        If oneSoil.Compression Is Nothing Then Return Nothing
        If oneSoil.SoilSettings_SD_FD Is Nothing Then Return Nothing
        Dim aDictionary As New Dictionary(Of String, String)
        aDictionary.Add("SoilGUID", ConvertGUIDToSql(oneSoil.Compression.SoilGUID, isSVCloud))
        aDictionary.Add("aco", ConvertDoubleToString(oneSoil.SoilSettings_SD_FD.Aco))
        aDictionary.Add("nco", ConvertDoubleToString(oneSoil.SoilSettings_SD_FD.Nco))
        aDictionary.Add("mco", ConvertDoubleToString(oneSoil.SoilSettings_SD_FD.Mco))
        aDictionary.Add("hrco", ConvertDoubleToString(oneSoil.SoilSettings_SD_FD.Hrco))
        aDictionary.Add("Compression_Fit", CInt(oneSoil.SoilSettings_SD_FD.Compression_Fit).ToString)
        aDictionary.Add("Compression_Error", ConvertDoubleToString(oneSoil.SoilSettings_SD_FD.Compression_Error))
        aDictionary.Add("Compression_Source", CType(oneSoil.SoilSettings_SD_FD.Compression_Source, Integer).ToString)
        Return UpdateSQLCreator("SV5_Compression", aDictionary)
    End Function

    ''' <summary>
    ''' Stores the Weibull parameters Awb, Bwb, Ewb and Fwb and the limit Lim_wb (written to the
    ''' Lim_Wb column), plus the fit flag, error and source code.
    ''' </summary>
    Public Shared Function UpdateWeibull(oneSoil As OneSoil, isSVCloud As Boolean) As String
        If oneSoil Is Nothing Then Return Nothing
        If oneSoil.Compression Is Nothing Then Return Nothing
        If oneSoil.SoilSettings_SD_WB Is Nothing Then Return Nothing
        Dim aDictionary As New Dictionary(Of String, String)
        aDictionary.Add("SoilGUID", ConvertGUIDToSql(oneSoil.Compression.SoilGUID, isSVCloud))
        aDictionary.Add("Awb", ConvertDoubleToString(oneSoil.SoilSettings_SD_WB.Awb))
        aDictionary.Add("Bwb", ConvertDoubleToString(oneSoil.SoilSettings_SD_WB.Bwb))
        aDictionary.Add("Ewb", ConvertDoubleToString(oneSoil.SoilSettings_SD_WB.Ewb))
        aDictionary.Add("Fwb", ConvertDoubleToString(oneSoil.SoilSettings_SD_WB.Fwb))
        aDictionary.Add("Lim_Wb", ConvertDoubleToString(oneSoil.SoilSettings_SD_WB.Lim_wb))
        aDictionary.Add("Weibull_Fit", CInt(oneSoil.SoilSettings_SD_WB.Weibull_Fit).ToString)
        aDictionary.Add("Weibull_Error", ConvertDoubleToString(oneSoil.SoilSettings_SD_WB.Weibull_Error))
        aDictionary.Add("Weibull_Source", CType(oneSoil.SoilSettings_SD_WB.Weibull_Source, Integer).ToString)
        Return UpdateSQLCreator("SV5_Compression", aDictionary)
    End Function

    ''' <summary>
    ''' Stores the power-function parameters Ap, Bp and Lim_p with the fit flag, error and source
    ''' code.
    ''' </summary>
    Public Shared Function UpdatePower(oneSoil As OneSoil, isSVCloud As Boolean) As String
        If oneSoil Is Nothing Then Return Nothing
        If oneSoil.Compression Is Nothing Then Return Nothing
        If oneSoil.SoilSettings_SD_Power_Function Is Nothing Then Return Nothing
        Dim aDictionary As New Dictionary(Of String, String)
        aDictionary.Add("SoilGUID", ConvertGUIDToSql(oneSoil.Compression.SoilGUID, isSVCloud))
        aDictionary.Add("Ap", ConvertDoubleToString(oneSoil.SoilSettings_SD_Power_Function.Ap))
        aDictionary.Add("Bp", ConvertDoubleToString(oneSoil.SoilSettings_SD_Power_Function.Bp))
        aDictionary.Add("Lim_p", ConvertDoubleToString(oneSoil.SoilSettings_SD_Power_Function.Lim_p))
        aDictionary.Add("Power_Fit", CInt(oneSoil.SoilSettings_SD_Power_Function.Power_Fit).ToString)
        aDictionary.Add("Power_Error", ConvertDoubleToString(oneSoil.SoilSettings_SD_Power_Function.Power_Error))
        aDictionary.Add("Power_Source", CType(oneSoil.SoilSettings_SD_Power_Function.Power_Source, Integer).ToString)
        Return UpdateSQLCreator("SV5_Compression", aDictionary)
    End Function

    ''' <summary>
    ''' Returns the oedometer points of one soil sorted by ascending net normal stress, including
    ''' the GUID and soil id columns. Unlike the other Get methods, it passes the caller's isSVCloud
    ''' flag to ConvertGUIDToSql.
    ''' </summary>
    Public Shared Function GetCompressionLabData(sGUID As Guid, isSVCloud As Boolean) As String
        Return "SELECT SV5_Compression_Oedometer_Compression.SoilGUID, SV5_Compression_Oedometer_Compression.Soil_Id, SV5_Compression_Oedometer_Compression.comoNet_Normal_Stress, SV5_Compression_Oedometer_Compression.comoVoid_Ratio FROM SV5_Compression_Oedometer_Compression WHERE SV5_Compression_Oedometer_Compression.SoilGUID = " & ConvertGUIDToSql(sGUID, isSVCloud) & " ORDER BY SV5_Compression_Oedometer_Compression.comoNet_Normal_Stress ASC"
    End Function

    ''' <summary>
    ''' Clears all oedometer points of the soil before a new set is written.
    ''' </summary>
    Public Shared Function DeleteCompressionLabDataSet(sGuid As Guid, isSVCloud As Boolean) As String
        Return "DELETE FROM SV5_Compression_Oedometer_Compression WHERE SoilGUID in (" & ConvertGUIDToSql(sGuid, isSVCloud) & ");"
    End Function

    ''' <summary>
    ''' Adds one oedometer point, with NS stored as net normal stress and VR as void ratio. The soil
    ''' id has its single quotes doubled, as in insertPermLabData.
    ''' </summary>
    Public Shared Function InsertCompressionLabData(sGUID As Guid, sID As String, NS As Double, VR As Double, isSVCloud As Boolean) As String
        Return "INSERT INTO SV5_Compression_Oedometer_Compression(SoilGUID, Soil_Id, comoNet_Normal_Stress, comoVoid_Ratio) VALUES(" & ConvertGUIDToSql(sGUID, isSVCloud) & ", '" & Replace(sID, "'", "''") & "', " & ConvertDoubleToString(NS) & ", " & ConvertDoubleToString(VR) & ");"

    End Function

End Class
End Namespace
