Imports SYMENIA.RenleLor5
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials
    ''' <summary>
    ''' Database I/O of a soil's specific heat record (table SV5_Specific_Heat), in the way
    ''' ThermalHelper stores the thermal conductivity record.
    ''' </summary>
    Public Class SpecificHeatHelper

        ''' <summary>
        ''' Writes the SpecificHeat record with REPLACE INTO. For the cloud target the statement is
        ''' passed back in SqlOutput and nothing is executed.
        ''' </summary>
        Public Shared Function SaveOneSpecificHeatInDB(ByVal aSoil As OneSoil, ByVal isSVCloud As Boolean, ByRef SqlOutput As String) As Boolean
            ' Returns False before any SQL is built when the soil or its SpecificHeat record is
            ' missing; SqlOutput is left unchanged here and on every other failure path.
            If aSoil Is Nothing OrElse aSoil.SpecificHeat Is Nothing Then Return False
            Try
                Dim sh As SpecificHeat = aSoil.SpecificHeat
                ' Each value is already a SQL literal: text is wrapped in single quotes with
                ' embedded quotes doubled (O'Neil becomes 'O''Neil'), the date becomes yyyy-MM-dd,
                ' enums become integers, Booleans become -1 or 0 through CInt, and a NaN specific
                ' heat turns into Null. A text field holding Nothing makes Replace throw, which
                ' the Catch turns into False.
                Dim values As New Dictionary(Of String, String) From {
                    {"SoilGUID", Miscelllaneous.ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud)},
                    {"Soil_Id", "'" & aSoil.SoilID.Replace("'", "''") & "'"},
                    {"Specific_Test_Method", "'" & sh.Specific_Test_Method.Replace("'", "''") & "'"},
                    {"Specific_Technician", "'" & sh.Specific_Technician.Replace("'", "''") & "'"},
                    {"Specific_Lab_Notes", "'" & sh.Specific_Lab_Notes.Replace("'", "''") & "'"},
                    {"Specific_Test_Date", "'" & sh.Specific_Test_Date.ToString("yyyy-MM-dd") & "'"},
                    {"Specific_Fit_Type", CInt(sh.Specific_Fit_Type).ToString()},
                    {"SH_of_Soil", Miscelllaneous.ConvertDoubleToString(sh.SH_of_Soil).Replace("NaN", "Null")},
                    {"Specific_Test", CInt(sh.Specific_Test).ToString()},
                    {"Specific_Predicted", CInt(sh.Specific_Predicted).ToString()}}
                ' The keys of the dictionary match the column names that LoadOneSpecificHeatFromDB
                ' reads back, so a new column must be added in both places.
                Dim strSQL As String = DBController.ReplaceSQLCreator("SV5_Specific_Heat", values)
                ' On the cloud path the statement is only built and handed back; the caller must
                ' run SqlOutput, and True means only that building succeeded.
                If isSVCloud Then
                    SqlOutput = strSQL
                    Return True
                End If
                ' On the local path the result is whatever DBModify reports for the statement.
                Return DBController.Instance().DBModify(strSQL)
            Catch ex As Exception
                ' Any exception is discarded and reported only as False.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads the soil's SpecificHeat record; aSoil.SpecificHeat is created first. False when no
        ''' single row is found.
        ''' </summary>
        Public Shared Function LoadOneSpecificHeatFromDB(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing Then Return False
            Try
                ' The record is created before the query, so the soil gets a default SpecificHeat
                ' even when the load then fails; an existing record is kept and overwritten field
                ' by field.
                If aSoil.SpecificHeat Is Nothing Then aSoil.SpecificHeat = New SpecificHeat(aSoil.SoilGUID, aSoil.SoilID)
                Dim dataT As DataTable = DBController.Instance().DBSelect(SQLprovider.GetOneSpecificHeat(aSoil.SoilGUID))
                ' Zero rows and duplicate rows both give False, and the fields keep their previous
                ' values.
                If dataT Is Nothing OrElse dataT.Rows.Count <> 1 Then Return False
                Dim row As DataRow = dataT.Rows(0)
                With aSoil.SpecificHeat
                    .Specific_Test_Method = DBController.convertDBString(row("Specific_Test_Method"))
                    .Specific_Technician = DBController.convertDBString(row("Specific_Technician"))
                    .Specific_Lab_Notes = DBController.convertDBString(row("Specific_Lab_Notes"))
                    .Specific_Test_Date = DBController.convertDBDate(row("Specific_Test_Date"))
                    ' The stored integer is cast back to the same SWCC_METHOD enum that the save
                    ' writes with CInt.
                    .Specific_Fit_Type = CType(DBController.convertDBInteger(row("Specific_Fit_Type")), SVFlux.SWCC.SWCC_METHOD)
                    .SH_of_Soil = DBController.convertDBDouble(row("SH_of_Soil"))
                    .Specific_Test = DBController.convertDBBoolean(row("Specific_Test"))
                    .Specific_Predicted = DBController.convertDBBoolean(row("Specific_Predicted"))
                End With
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class
End Namespace
