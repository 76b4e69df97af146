' Builds SQL statement text for reading, replacing and updating per-soil lab data and fitted
' parameters across the compression, conductivity, shrinkage, thermal, unfrozen-water and shear
' tables. No function here runs a query; each returns a string for the caller to execute. Every
' statement is keyed by a soil GUID rendered through ConvertGUIDToSql, passing isSVCloud where the
' function takes it and False where it does not. Raw lab points follow a Get/Delete/Insert trio
' per table, so deleting a GUID's rows before inserting one row per point replaces the set instead
' of appending to it. Fitted parameters are written by Update functions that fill a
' column-to-value dictionary and hand it, with a table name, to DBController.UpdateSQLCreator.
Namespace RenleLor5
Partial Public Class SQLprovider
    'compression
    Public Shared Function GetReboundLabData(sGUID As Guid, isSVCloud As Boolean) As String
        ' Rows are sorted by net normal stress ascending, so a reader gets the rebound points in
        ' loading order whatever order they were inserted in. The selected columns are the same
        ' ones InsertReboundLabData writes.
        Return "SELECT SV5_Compression_Oedometer_Rebound.SoilGUID, SV5_Compression_Oedometer_Rebound.Soil_Id, " +
                "SV5_Compression_Oedometer_Rebound.reboNet_Normal_Stress, SV5_Compression_Oedometer_Rebound.reboVoid_Ratio " +
                "FROM SV5_Compression_Oedometer_Rebound WHERE SV5_Compression_Oedometer_Rebound.SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + " " +
                "ORDER BY SV5_Compression_Oedometer_Rebound.reboNet_Normal_Stress ASC"
    End Function
    Public Shared Function DeleteReboundLabDataSet(sGuid As Guid, isSVCloud As Boolean) As String
        ' The IN list holds exactly one converted GUID, so it acts as an equality test and removes
        ' every rebound row for that soil. This lets the caller clear a set before reinserting it.
        Return "DELETE FROM SV5_Compression_Oedometer_Rebound WHERE SoilGUID in (" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGuid, isSVCloud) + ");"
    End Function
    Public Shared Function InsertReboundLabData(sGUID As Guid, sID As String, NS As Double, VR As Double, isSVCloud As Boolean) As String
        ' Soil_Id is the only text value; it is wrapped in single quotes after each embedded quote
        ' is doubled, so an id of B'3 becomes 'B''3' and does not end the literal early. Numbers
        ' go in unquoted through ConvertDoubleToString.
        Return "INSERT INTO SV5_Compression_Oedometer_Rebound(SoilGUID, Soil_Id, reboNet_Normal_Stress, reboVoid_Ratio) " +
                "VALUES(" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + ", '" + Replace(sID, "'", "''") + "', " + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(NS) + ", " + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VR) + ");"
    End Function

    'compression
    Public Shared Function UpdatePerysoftEstimation(sGUID As Guid, NewSCP As Double, MergePoint As Integer, Predicted As Boolean) As String
        ' Each Update function gathers column-name-to-value pairs whose values are already
        ' formatted SQL text (the converted GUID, numeric strings and flags), not raw .NET values.
        Dim values As New Dictionary(Of String, String)
        ' SoilGUID is added like any other column and rendered with isSVCloud fixed to False here.
        ' Dictionary.Add throws on a duplicate key, so each column name may appear only once.
        values.Add("SoilGUID", SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False))
        values.Add("New_Soild_Content_P", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(NewSCP))
        ' MergePoint is an Integer that widens implicitly to Double for ConvertDoubleToString, so
        ' a merge point of 7 goes through the same numeric formatting as the fitted values.
        values.Add("Merge_Point", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(MergePoint))
        ' In Visual Basic, CInt on a Boolean gives -1 for True and 0 for False, so this flag is
        ' stored as "-1" or "0", not "1" or "0". Code that reads the column back should test for
        ' nonzero.
        values.Add("Perysoft_Predicted", CInt(Predicted).ToString())
        ' UpdatePerysoftEstimation and UpdateClassicEstimation both target SV5_Compression but
        ' name different columns: New_Soild_Content_P and Merge_Point here, versus
        ' New_Soild_Content_C, Classic_CS and Classic_CC there.
        Return DBController.UpdateSQLCreator("SV5_Compression", values)
    End Function
    Public Shared Function UpdateClassicEstimation(sGUID As Guid, NewSCC As Double, Cs As Double, Cc As Double, Predicted As Boolean) As String
        ' Follows the same pattern as the Perysoft update: the GUID with isSVCloud fixed to False,
        ' three formatted doubles, and a -1/0 flag.
        Dim values As New Dictionary(Of String, String)
        values.Add("SoilGUID", SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False))
        values.Add("New_Soild_Content_C", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(NewSCC))
        values.Add("Classic_CS", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(Cs))
        values.Add("Classic_CC", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(Cc))
        ' Classic_Predicted receives -1 when Predicted is True and 0 otherwise.
        values.Add("Classic_Predicted", CInt(Predicted).ToString())
        Return DBController.UpdateSQLCreator("SV5_Compression", values)
    End Function

    Public Shared Function DeleteCompression(sGUID As Guid) As String
        ' Removes the soil's row or rows in SV5_Compression only. The rebound points live in
        ' SV5_Compression_Oedometer_Rebound and are removed by DeleteReboundLabDataSet.
        Return "DELETE FROM SV5_Compression WHERE SoilGUID =" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False) + ";"
    End Function

    'classic
    Public Shared Function GetOnekVoid(sGUID As Guid) As String
        ' SELECT * returns every column of the kVoid row, including the Taylor and single-power
        ' fields written by the Update functions below.
        Return "SELECT * FROM SV5_kVoid WHERE SV5_kVoid.SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False) + ";"
    End Function
    Public Shared Function GetkVoidLabData(sGUID As Guid, isSVCloud As Boolean) As String
        ' Points are ordered by void ratio ascending. This is the column InsertkVoidLabData fills
        ' from its VR argument, with hydeeConductivity taken from kSat.
        Return "SELECT SV5_kVoid_Experimental.SoilGUID, SV5_kVoid_Experimental.Soil_Id, SV5_kVoid_Experimental.hydeeVoid_Ratio, " +
                "SV5_kVoid_Experimental.hydeeConductivity " +
                "FROM SV5_kVoid_Experimental WHERE SV5_kVoid_Experimental.SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + "" +
                "ORDER BY SV5_kVoid_Experimental.hydeeVoid_Ratio ASC"
    End Function
    Public Shared Function DeletekVoidLabDataSet(sGuid As Guid, isSVCloud As Boolean) As String
        ' Clears every experimental conductivity point for the soil, so a following series of
        ' InsertkVoidLabData calls forms a complete new set.
        Return "DELETE FROM SV5_kVoid_Experimental WHERE SoilGUID in (" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGuid, isSVCloud) + ");"
    End Function
    Public Shared Function InsertkVoidLabData(sGUID As Guid, sID As String, VR As Double, kSat As Double, isSVCloud As Boolean) As String
        ' VR goes to hydeeVoid_Ratio and kSat to hydeeConductivity; the soil id is quote-doubled
        ' as in the other Insert functions.
        Return "INSERT INTO SV5_kVoid_Experimental(SoilGUID, Soil_Id, hydeeVoid_Ratio, hydeeConductivity) " +
                "VALUES(" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + ", '" + Replace(sID, "'", "''") + "', " + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VR) + ", " + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(kSat) + ");"
    End Function

    Public Shared Function UpdateTaylorEstimation(sGUID As Guid, co As Double, err As Double, Predicted As Boolean, isSVCloud As Boolean) As String
        Dim values As New Dictionary(Of String, String)
        ' Unlike the compression updates, this one passes isSVCloud through when rendering the
        ' GUID.
        values.Add("SoilGUID", SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud))
        values.Add("Taylor_Coefficient", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(co))
        values.Add("Taylor_Error", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(err))
        values.Add("Taylor_Predicted", CInt(Predicted).ToString())
        ' Taylor_Coefficient, Taylor_Error and Taylor_Predicted sit on the same SV5_kVoid row as
        ' the single-power columns written by UpdateSinglePower.
        Return DBController.UpdateSQLCreator("SV5_kVoid", values)
    End Function

    Public Shared Function UpdateSinglePower(sGUID As Guid, c As Double, d As Double, err As Double, source As SVSFEModels.Materials.ConductivityvsVoidRatio.CONDUCTIVITYVSVR_ESTIMATION, _
                                       Predicted As Boolean, isSVCloud As Boolean) As String
        Dim values As New Dictionary(Of String, String)
        values.Add("SoilGUID", SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud))
        values.Add("Single_Power_C", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(c))
        values.Add("Single_Power_D", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(d))
        values.Add("Single_Power_Error", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(err))
        ' The estimation enum is stored as its underlying integer, so renumbering
        ' CONDUCTIVITYVSVR_ESTIMATION members would change the meaning of rows already saved.
        values.Add("Single_Power_Source", CInt(source).ToString)
        ' The Predicted argument is stored in Single_Power_Fit, again as -1 or 0.
        values.Add("Single_Power_Fit", CInt(Predicted).ToString())
        Return DBController.UpdateSQLCreator("SV5_kVoid", values)
    End Function

    Public Shared Function DeletekVoid(sGUID As Guid) As String
        ' Drops the kVoid row only; the experimental points live in SV5_kVoid_Experimental and are
        ' removed by DeletekVoidLabDataSet.
        Return "DELETE FROM SV5_kVoid WHERE SoilGUID =" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False) + ";"
    End Function


    'Shrinkage
    Public Shared Function GetOneShrinkage(sGUID As Guid) As String
        ' Returns every column of the shrinkage row, which holds both the Estimated_ set from
        ' UpdatePeltatraPTF and the fitted set from UpdateHyperbolicFit.
        Return "SELECT * FROM SV5_Shrinkage WHERE SV5_Shrinkage.SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False) + ";"
    End Function
    Public Shared Function GetShrinkageLabData(sGUID As Guid, isSVCloud As Boolean) As String
        ' Column names are unqualified because only one table is read. Points are ordered by void
        ' ratio descending, the reverse of the conductivity query.
        Return "SELECT SoilGUID, Soil_Id, shreGravimetric_Water_Content, shreVoid_Ratio " +
                "FROM SV5_Shrinkage_Experimental WHERE SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + " " +
                "ORDER BY shreVoid_Ratio DESC;"
    End Function
    Public Shared Function DeleteShrinkageLabDataSet(sGuid As Guid, isSVCloud As Boolean) As String
        ' Uses the same one-element IN pattern as the other set deletes, removing all shrinkage
        ' points for the soil.
        Return "DELETE FROM SV5_Shrinkage_Experimental WHERE SoilGUID in (" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGuid, isSVCloud) + ");"
    End Function
    Public Shared Function InsertShrinkageLabData(sGUID As Guid, sID As String, GWC As Double, VR As Double, isSVCloud As Boolean) As String
        ' GWC fills shreGravimetric_Water_Content and VR fills shreVoid_Ratio.
        Return "INSERT INTO SV5_Shrinkage_Experimental(SoilGUID, Soil_Id, shreGravimetric_Water_Content, shreVoid_Ratio) " +
                "VALUES(" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + ", '" + Replace(sID, "'", "''") + "', " + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(GWC) + ", " + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VR) + ");"
    End Function

    Public Shared Function UpdatePeltatraPTF(sGUID As Guid, ash As Double, bsh As Double, csh As Double, limit As Double, aev As Double, err As Double, _
                                             Predicted As Boolean, isSVCloud As Boolean) As String
        Dim values As New Dictionary(Of String, String)
        ' The Estimated_ prefix keeps these pedotransfer results separate from the hyperbolic fit
        ' columns on the same SV5_Shrinkage row.
        values.Add("SoilGUID", SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud))
        values.Add("Estimated_ash", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(ash))
        values.Add("Estimated_bsh", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(bsh))
        values.Add("Estimated_csh", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(csh))
        values.Add("Estimated_Shrinkage_Limit", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(limit))
        values.Add("Estimated_Air_Entry_Value", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aev))
        ' Shrinkage_Estimated is -1 or 0, from CInt on Predicted.
        values.Add("Shrinkage_Estimated", CInt(Predicted).ToString())
        values.Add("Shrinkage_Estimated_Error", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(err))
        Return DBController.UpdateSQLCreator("SV5_Shrinkage", values)
    End Function

    Public Shared Function UpdateHyperbolicFit(sGUID As Guid, ash As Double, bsh As Double, csh As Double, limit As Double, aev As Double, err As Double, _
                                             source As SVSFEModels.Materials.Shrinkage.SHRINKAGE_SOURCE, fitted As Boolean, isSVCloud As Boolean) As String
        Dim values As New Dictionary(Of String, String)
        values.Add("SoilGUID", SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud))
        ' These unprefixed columns (ash, bsh, csh, Shrinkage_Limit and True_Air_Entry_Value) are
        ' the fitted counterparts of the Estimated_ values written by UpdatePeltatraPTF.
        values.Add("ash", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(ash))
        values.Add("bsh", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(bsh))
        values.Add("csh", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(csh))
        values.Add("Shrinkage_Limit", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(limit))
        values.Add("True_Air_Entry_Value", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aev))
        values.Add("Shrinkage_Fit", CInt(fitted).ToString())
        values.Add("Shrinkage_Fit_Error", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(err))
        ' SHRINKAGE_SOURCE is stored as its integer value, so the enum's numbering is part of the
        ' saved data.
        values.Add("Shrinkage_Source", CInt(source).ToString)
        Return DBController.UpdateSQLCreator("SV5_Shrinkage", values)
    End Function

    Public Shared Function DeleteShrinkage(sGUID As Guid) As String
        ' Removes the shrinkage row only; lab points are removed by DeleteShrinkageLabDataSet.
        Return "DELETE FROM SV5_Shrinkage WHERE SoilGUID =" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False) + ";"
    End Function

    'ThermalFct
    Public Shared Function GetThermalLabData(sGUID As Guid, isSVCloud As Boolean) As String
        ' Thermal points are returned sorted by suction descending.
        Return "SELECT SoilGUID, Soil_Id, theeSuction, theeThermal_Conductivity FROM SV5_Thermal_Experimental WHERE SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + "ORDER BY theeSuction DESC;"
    End Function
    Public Shared Function DeleteThermalLabDataSet(sGuid As Guid, isSVCloud As Boolean) As String
        ' Removes every thermal conductivity point for the soil, so a fresh set can be inserted.
        Return "DELETE FROM SV5_Thermal_Experimental WHERE SoilGUID in (" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGuid, isSVCloud) + ");"
    End Function
    Public Shared Function InsertThermalLabData(sGUID As Guid, sID As String, S As Double, VWC As Double, isSVCloud As Boolean) As String
        ' Column names are bracketed here but not in the other statements. S fills theeSuction and
        ' the VWC argument fills theeThermal_Conductivity.
        Return "INSERT INTO SV5_Thermal_Experimental([SoilGUID], [Soil_Id], [theeSuction], [theeThermal_Conductivity]) VALUES(" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + ", '" + Replace(sID, "'", "''") + "', " + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(S) + ", " + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VWC) + ");"
    End Function

    'ThermalPCM
    Public Shared Function GetOneThermal(sGUID As Guid) As String
        ' Returns the full SV5_Thermal row for the soil, with isSVCloud fixed to False.
        Return "SELECT * FROM SV5_Thermal WHERE SV5_Thermal.SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False) + ";"
    End Function

    'Unfrozen 
    Public Shared Function GetOneUnfrozen(sGUID As Guid) As String
        ' Returns the full SV5_Unfrozen row, whose columns are filled by the cooling, warming and
        ' Black PTF updates below.
        Return "SELECT * FROM SV5_Unfrozen WHERE SV5_Unfrozen.SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False) + ";"
    End Function

    'Unfrozen water Cooling
    Public Shared Function GetUnfrozenCoolingLabData(sGUID As Guid, isSVCloud As Boolean) As String
        ' Cooling points are sorted by temperature in the database's default ascending order.
        Return "SELECT SoilGUID, Soil_Id, frocTemperature, frocUnfrozen_VWC FROM SV5_UnfrozenWater_Cooling WHERE SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + "ORDER BY frocTemperature ;"
    End Function
    Public Shared Function DeleteUnfrozenCoolingLabDataSet(sGuid As Guid, isSVCloud As Boolean) As String
        ' Uses an equality test rather than the one-element IN used by the other set deletes; both
        ' forms remove all cooling rows for the GUID.
        Return "DELETE FROM SV5_UnfrozenWater_Cooling WHERE SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGuid, isSVCloud) + ";"
    End Function
    Public Shared Function InsertUnfrozenCoolingLabData(sGUID As Guid, sID As String, T As Double, VWC As Double, isSVCloud As Boolean) As String
        ' T fills frocTemperature and VWC fills frocUnfrozen_VWC.
        Return "INSERT INTO SV5_UnfrozenWater_Cooling( SoilGUID, Soil_Id, frocTemperature, frocUnfrozen_VWC ) VALUES(" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + ", '" + Replace(sID, "'", "''") + "', " + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(T) + ", " + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VWC) + ");"
    End Function

    'Unfrozen water Warming
    Public Shared Function GetUnfrozenWarmingLabData(sGUID As Guid, isSVCloud As Boolean) As String
        ' Warming points are sorted by temperature ascending, like the cooling query, so both
        ' curves come back in the same direction.
        Return "SELECT SoilGUID, Soil_Id, frowTemperature, frowUnfrozen_VWC FROM SV5_UnfrozenWater_Warming WHERE SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + "ORDER BY frowTemperature ;"
    End Function
    Public Shared Function DeleteUnfrozenWarmingLabDataSet(sGuid As Guid, isSVCloud As Boolean) As String
        ' Removes all warming rows for the soil, so a new set of InsertUnfrozenWarmingLabData
        ' statements replaces rather than adds to it.
        Return "DELETE FROM SV5_UnfrozenWater_Warming WHERE SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGuid, isSVCloud) + ";"
    End Function
    Public Shared Function InsertUnfrozenWarmingLabData(sGUID As Guid, sID As String, T As Double, VWC As Double, isSVCloud As Boolean) As String
        ' Uses the frow-prefixed columns; otherwise it matches the cooling insert.
        Return "INSERT INTO SV5_UnfrozenWater_Warming( SoilGUID, Soil_Id, frowTemperature, frowUnfrozen_VWC ) VALUES(" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + ", '" + Replace(sID, "'", "''") + "', " + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(T) + ", " + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VWC) + ");"
    End Function

    Public Shared Function UpdateBlackPTF(sGUID As Guid, FitType As SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD, CoolFit As Boolean, CoolErr As Double, WarmFit As Boolean, WarmErr As Double, _
                                          isSVCloud As Boolean) As String
        Dim values As New Dictionary(Of String, String)
        values.Add("SoilGUID", SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud))
        ' FitType is stored as its SWCC_METHOD integer. The cooling and warming flags each become
        ' -1 or 0 and are stored next to their own error values.
        values.Add("Unfrozen_Fit_Type", CInt(FitType).ToString)
        values.Add("Unfrozen_Estimated_Cooling", CInt(CoolFit).ToString())
        values.Add("Unfrozen_Estimated_Cooling_Error", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(CoolErr))
        values.Add("Unfrozen_Estimated_Warming", CInt(WarmFit).ToString())
        values.Add("Unfrozen_Estimated_Warming_Error", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(WarmErr))
        Return DBController.UpdateSQLCreator("SV5_Unfrozen", values)
    End Function


    Public Shared Function UpdateCoolingFit(sGUID As Guid, Source As SVSFEModels.Materials.UnfrozenWaterContent.UNFROZEN_SOURCE, afc As Double, nfc As Double, mfc As Double, _
                                             fit As Boolean, err As Double, isSVCloud As Boolean) As String
        Dim values As New Dictionary(Of String, String)
        values.Add("SoilGUID", SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud))
        ' The cooling source enum is stored as an integer; afc, nfc and mfc are changed only by
        ' the numeric formatting.
        values.Add("Cooling_Data_Source", CInt(Source).ToString)
        values.Add("afc", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(afc))
        values.Add("nfc", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(nfc))
        values.Add("mfc", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(mfc))
        values.Add("Cooling_Fit", CInt(fit).ToString())
        values.Add("Cooling_Fit_Error", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(err))
        Return DBController.UpdateSQLCreator("SV5_Unfrozen", values)
    End Function

    Public Shared Function UpdateWarmingFit(sGUID As Guid, Source As SVSFEModels.Materials.UnfrozenWaterContent.UNFROZEN_SOURCE, afw As Double, nfw As Double, mfw As Double, _
                                             fit As Boolean, err As Double, isSVCloud As Boolean) As String
        Dim values As New Dictionary(Of String, String)
        values.Add("SoilGUID", SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud))
        ' Mirrors UpdateCoolingFit with the fw-suffixed columns, so the cooling and warming fits
        ' occupy separate columns of the same SV5_Unfrozen row.
        values.Add("Warming_Data_Source", CInt(Source).ToString)
        values.Add("afw", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(afw))
        values.Add("nfw", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(nfw))
        values.Add("mfw", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(mfw))
        values.Add("Warming_Fit", CInt(fit).ToString())
        values.Add("Warming_Fit_Error", SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(err))
        Return DBController.UpdateSQLCreator("SV5_Unfrozen", values)
    End Function

    'Thermal and Flux
    Public Shared Function GetOneSpecificHeat(sGUID As Guid) As String
        ' Returns the full specific heat row for the soil.
        Return "SELECT * FROM SV5_Specific_Heat WHERE SV5_Specific_Heat.SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False) + ";"
    End Function

    'slope
    'Direct Shear
    Public Shared Function GetOneDirectShear(sGUID As Guid) As String
        ' Returns the full direct shear row for the soil.
        Return "SELECT * FROM SV5_Shear_Box WHERE SV5_Shear_Box.SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False) + ";"
    End Function
    'shear triaxial 
    Public Shared Function GetOneShearTriaxial(sGUID As Guid) As String
        ' Returns the full triaxial row for the soil.
        Return "SELECT * FROM SV5_Shear_Triaxial WHERE SV5_Shear_Triaxial.SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False) + ";"
    End Function
    Public Shared Function GetDirectShearLabData(sGUID As Guid, isSVCloud As Boolean) As String
        ' Ordering by specimen id, then normal stress, groups each specimen's points together and
        ' sorts them within each group.
        Return "SELECT SoilGUID, Soil_Id, Shear_Box_Specimen_ID, Normal_Stress,Shear_Stress,Pore_Air_Pressure,Pore_Water_Pressure,Shear_Void_Ratio,Shear_Displacement,Vertical_Displacement" +
                " FROM SV5_Shear_Box_Experimental WHERE SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + " ORDER BY Shear_Box_Specimen_ID, Normal_Stress;"
    End Function
    Public Shared Function GetShearTriaxialLabData(sGUID As Guid, isSVCloud As Boolean) As String
        ' Triaxial points are grouped by specimen id and sorted by Sigma_1 within each specimen.
        Return "SELECT SoilGUID, Soil_Id, Triaxial_Specimen_ID, Sigma_1,Sigma_3,Pore_Air_Pressure,Pore_Water_Pressure,Triaxial_Void_Ratio" +
                " FROM SV5_Shear_Triaxial_Experimental WHERE SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + " ORDER BY Triaxial_Specimen_ID, Sigma_1;"
    End Function
    Public Shared Function DeleteDirectShearLabDataSet(sGuid As Guid, isSVCloud As Boolean) As String
        ' Removes every direct shear point for the soil.
        Return "DELETE FROM SV5_Shear_Box_Experimental WHERE SoilGUID in (" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGuid, isSVCloud) + ");"
    End Function
    Public Shared Function DeleteShearTriaxialLabDataSet(sGuid As Guid, isSVCloud As Boolean) As String
        ' Removes every triaxial point for the soil.
        Return "DELETE FROM SV5_Shear_Triaxial_Experimental WHERE SoilGUID in (" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGuid, isSVCloud) + ");"
    End Function
    Public Shared Function InsertDirectShearLabData(aData As SVSFEModels.EvneRa.Common.DirectShear_Experimental, sGUID As Guid, sID As String, isSVCloud As Boolean) As String
        ' Writes one DirectShear_Experimental record per call. Both the soil id and the specimen
        ' id are quote-doubled, and the seven numeric fields follow in the listed column order.
        Return "INSERT INTO SV5_Shear_Box_Experimental(SoilGUID, Soil_Id, Shear_Box_Specimen_ID, Normal_Stress,Shear_Stress,Pore_Air_Pressure,Pore_Water_Pressure,Shear_Void_Ratio,Shear_Displacement,Vertical_Displacement ) " +
                "VALUES(" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + ", '" + Replace(sID, "'", "''") +
                "', '" + Replace(aData.Shear_Box_Specimen_ID, "'", "''") + "', " + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aData.Normal_Stress) + " ," + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aData.Shear_Stress) + "," +
                SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aData.Pore_Air_Pressure) + "," + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aData.Pore_Water_Pressure) + "," +
                SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aData.Shear_Void_Ratio) + "," + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aData.Shear_Displacement) + "," +
                SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aData.Vertical_Displacement) + " );"
    End Function
    Public Shared Function InsertShearTriaxialLabData(aData As SVSFEModels.EvneRa.Common.ShearTriaxial_Experimental, sGUID As Guid, sID As String, isSVCloud As Boolean) As String
        ' The specimen id is quote-doubled like the soil id, and the five numeric fields of the
        ' ShearTriaxial_Experimental record follow in the listed column order.
        Return "INSERT INTO SV5_Shear_Triaxial_Experimental(SoilGUID, Soil_Id, Triaxial_Specimen_ID, Sigma_1,Sigma_3,Pore_Air_Pressure,Pore_Water_Pressure,Triaxial_Void_Ratio ) " +
                "VALUES(" + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) + ", '" + Replace(sID, "'", "''") +
                "', '" + Replace(aData.Triaxial_Specimen_ID, "'", "''") + "', " + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aData.Sigma_1) + " ," + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aData.Sigma_3) + "," +
                SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aData.Pore_Air_Pressure) + "," + SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aData.Pore_Water_Pressure) + "," +
                SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aData.Triaxial_Void_Ratio) + " );"
    End Function

    Public Shared Function GetOneShearStrength(sGUID As Guid) As String
        ' Returns the full SV5_Shear_Strength row for the soil, with isSVCloud fixed to False.
        Return "SELECT * FROM SV5_Shear_Strength WHERE SV5_Shear_Strength.SoilGUID = " + SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False) + ";"
    End Function

End Class

End Namespace
