Imports System
Imports System.Data
Imports System.Windows.Forms
Imports SYMENIA.SVSFEModels.Materials
Imports System.Reflection
Imports SYMENIA.RenleLor5
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.EvneRa.Common
''' <summary>
''' Moves shear triaxial test data for one soil between the database and the in-memory soil model.
''' Lab readings are fetched by the soil's GUID into a fresh list of experimental rows on SoilData,
''' and the test summary is read from a single database row into aSlopeSoil.ShearTriaxial; either
''' container is created when absent. Saving goes the other way: it reflects over the ShearTriaxial
''' properties, turns each Guid, Double, DateTime, String or Boolean value into SQL literal text,
''' and builds one REPLACE statement that uses the property names as columns. That statement is
''' either executed through DBController or, for the cloud path, handed back to the caller
''' unexecuted.
''' </summary>
Public Class ShearTriaxialHelper

    ''' <summary>
    ''' Get the Shear Triaxial data
    ''' </summary>
    Public Shared Function GetShearTriaxialLabData(ByVal aSoil As OneSoil) As Boolean
        ' Missing containers are created first, so the list below can always be cleared and filled
        ' without null checks.
        If aSoil.SoilData Is Nothing Then
            aSoil.SoilData = New Soil_Data
        End If

        If aSoil.SoilData.shearTriaxialData Is Nothing Then
            aSoil.SoilData.shearTriaxialData = New List(Of ShearTriaxial_Experimental)
        End If

        ' Clearing before the fetch means that calling this again replaces the readings instead of
        ' appending duplicates.
        aSoil.SoilData.shearTriaxialData.Clear()

        Dim aTable As DataTable = RenleLor5.DBController.Instance.GetShearTriaxialLabData(aSoil.SoilGUID)
        ' Each row becomes one ShearTriaxial_Experimental in table order, and each column goes
        ' through the DBController converters.
        If aTable IsNot Nothing AndAlso aTable.Rows.Count > 0 Then
            For iRow As Integer = 0 To aTable.Rows.Count - 1
                Dim dSTP As New ShearTriaxial_Experimental
                dSTP.Triaxial_Specimen_ID = DBController.convertDBString(aTable.Rows(iRow).Item("Triaxial_Specimen_ID"))
                dSTP.Sigma_1 = DBController.convertDBDouble(aTable.Rows(iRow).Item("Sigma_1"))
                dSTP.Sigma_3 = DBController.convertDBDouble(aTable.Rows(iRow).Item("Sigma_3"))
                dSTP.Pore_Air_Pressure = DBController.convertDBDouble(aTable.Rows(iRow).Item("Pore_Air_Pressure"))
                dSTP.Pore_Water_Pressure = DBController.convertDBDouble(aTable.Rows(iRow).Item("Pore_Water_Pressure"))
                dSTP.Triaxial_Void_Ratio = DBController.convertDBDouble(aTable.Rows(iRow).Item("Triaxial_Void_Ratio"))
                aSoil.SoilData.shearTriaxialData.Add(dSTP)
            Next
        End If

        ' Only a missing table counts as failure; an empty table still returns True and leaves the
        ' list empty.
        If aTable Is Nothing Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Load the Triaxial info for one soil model.
    ''' </summary>
    ''' <param name="aSoil">Soil model to load triaxial information for</param>
    ''' <returns>True if successful</returns>
    Public Shared Function LoadOneShearTriaxialFromDB(ByVal aSoil As OneSoil) As Boolean

        Try

            If aSoil Is Nothing Then
                Return False
            End If

            If aSoil.aSlopeSoil Is Nothing Then
                Return False
            End If

            ' An existing ShearTriaxial object is reused, so its values survive when the query
            ' returns no matching row.
            If aSoil.aSlopeSoil.ShearTriaxial Is Nothing Then
                aSoil.aSlopeSoil.ShearTriaxial = New SYMENIA.SVSFEModels.EvneRa.Common.ShearTriaxial(aSoil.SoilGUID, aSoil.SoilID)
            End If

            Dim dt As DataTable = RenleLor5.DBController.Instance.GetOneShearTriaxial(aSoil.SoilGUID)

            If dt Is Nothing Then
                Return False
            End If

            ' Fields are copied only when exactly one row comes back; zero or several rows leave
            ' the object unchanged yet still return True.
            If dt.Rows.Count = 1 Then
                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Test_Method = DBController.convertDBString(dt.Rows(0).Item("Triaxial_Test_Method"))
                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Technician = DBController.convertDBString(dt.Rows(0).Item("Triaxial_Technician"))
                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Lab_Notes = DBController.convertDBString(dt.Rows(0).Item("Triaxial_Lab_Notes"))
                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Test_Date = DBController.convertDBDate(dt.Rows(0).Item("Triaxial_Test_Date"))
                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Effective_Angle = DBController.convertDBDouble(dt.Rows(0).Item("Triaxial_Effective_Angle"))
                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Effective_Cohesion = DBController.convertDBDouble(dt.Rows(0).Item("Triaxial_Effective_Cohesion"))
                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Specimen_Diameter = DBController.convertDBDouble(dt.Rows(0).Item("Triaxial_Specimen_Diameter"))
                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Specimen_Height = DBController.convertDBDouble(dt.Rows(0).Item("Triaxial_Specimen_Height"))
                aSoil.aSlopeSoil.ShearTriaxial.Shear_Parameter = DBController.convertDBDouble(dt.Rows(0).Item("Shear_Parameter"))
                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Failure_Mode = DBController.convertDBString(dt.Rows(0).Item("Triaxial_Failure_Mode"))
                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Error = DBController.convertDBDouble(dt.Rows(0).Item("Triaxial_Error"))
                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Unsat_Error = DBController.convertDBDouble(dt.Rows(0).Item("Triaxial_Unsat_Error"))
                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Water_Content_Before = DBController.convertDBDouble(dt.Rows(0).Item("Triaxial_Water_Content_Before"))
                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Water_Content_After = DBController.convertDBDouble(dt.Rows(0).Item("Triaxial_Water_Content_After"))
                aSoil.aSlopeSoil.ShearTriaxial.Triaxial_Dry_Density = DBController.convertDBDouble(dt.Rows(0).Item("Triaxial_Dry_Density"))
            End If

            Return True

        Catch ex As Exception
            ' Any exception is logged through Trace and then falls through to the final Return
            ' False.
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
        Return False

    End Function


    ''' <summary>
    ''' Save the shear triaxial parameters in the current soil in the SQLite database.
    ''' </summary>
    ''' <param name="aSoil">Soil model to save the shear triaxial test for</param>
    ''' <returns>True if successful</returns>
    Public Shared Function SaveOneShearTriaxialInDB(ByVal aSoil As OneSoil, ByRef SqlOutput As String, isSVCloud As Boolean) As Boolean
        If aSoil Is Nothing OrElse aSoil.aSlopeSoil Is Nothing OrElse aSoil.aSlopeSoil.ShearTriaxial Is Nothing Then
            Return False
        End If

        ' A triaxial record with no soil GUID yet takes the owning soil's GUID and ID, so the
        ' saved row is keyed to this soil.
        If aSoil.aSlopeSoil.ShearTriaxial.SoilGUID = New Guid OrElse aSoil.aSlopeSoil.ShearTriaxial.SoilGUID = Guid.Empty Then
            aSoil.aSlopeSoil.ShearTriaxial.SoilGUID = aSoil.SoilGUID
            aSoil.aSlopeSoil.ShearTriaxial.Soil_ID = aSoil.SoilID
        End If

        Dim colString As String = ""
        Dim valuesString As String = ""
        Dim table As String = "SV5_Shear_Triaxial"

        ' Every public property of ShearTriaxial becomes a column of the same name, so adding a
        ' property of a handled type adds a column to the statement.
        Dim AllProps As PropertyInfo() = GetType(ShearTriaxial).GetProperties
        Dim strFromDB As String = ""
        Dim sqlDict As New Dictionary(Of String, String)
        Dim sqlQueryString As String = ""

        Try
            'converts all of the properties into a dictionary of strings of the db column 
            For Each aProp In AllProps
                ' Guid values are formatted by a helper that receives the cloud flag.
                If aProp.PropertyType.Equals(GetType(Guid)) Then
                    sqlDict.Add(aProp.Name, Miscelllaneous.ConvertGUIDToSql(aProp.GetValue(aSoil.aSlopeSoil.ShearTriaxial, Nothing), isSVCloud))
                End If
                If aProp.PropertyType.Equals(GetType(Double)) Then
                    ' Doubles that are NaN come out as the text "NaN", which is swapped for Null
                    ' so that unset numbers are stored as SQL NULL.
                    sqlDict.Add(aProp.Name, Miscelllaneous.ConvertDoubleToString(aProp.GetValue(aSoil.aSlopeSoil.ShearTriaxial, Nothing)).Replace("NaN", "Null"))
                ElseIf aProp.PropertyType.Equals(GetType(DateTime)) Then
                    Dim currentDate As DateTime = aProp.GetValue(aSoil.aSlopeSoil.ShearTriaxial, Nothing)
                    ' Dates are written as quoted yyyy-MM-dd text, and any time of day is dropped.
                    strFromDB = currentDate.ToString("yyyy-MM-dd")
                    sqlDict.Add(aProp.Name, "'" & strFromDB & "'")
                ElseIf aProp.PropertyType.Equals(GetType(String)) Then
                    ' String values go through the escape helper, which receives the cloud flag,
                    ' before they are wrapped in single quotes.
                    sqlDict.Add(aProp.Name, "'" & Miscelllaneous.ConvertEscapeSequences(isSVCloud, aProp.GetValue(aSoil.aSlopeSoil.ShearTriaxial, Nothing).ToString) & "'")
                ElseIf aProp.PropertyType.Equals(GetType(Boolean)) Then
                    ' VB's CInt turns True into -1 and False into 0, so those are the numbers
                    ' written.
                    sqlDict.Add(aProp.Name, CInt(aProp.GetValue(aSoil.aSlopeSoil.ShearTriaxial, Nothing)).ToString)
                End If
            Next

            ' REPLACE INTO inserts the row or, in SQLite, replaces an existing row that clashes on
            ' a unique key, so saving the same soil again overwrites its row.
            sqlQueryString = "REPLACE INTO " & table & " ("
            ' Columns and values are taken from the same enumeration of the dictionary, so their
            ' positions always line up.
            For Each kvp In sqlDict
                colString = colString & kvp.Key & ","
                valuesString = valuesString & kvp.Value & ","
            Next

            ' The trailing commas are trimmed; for example, properties A and B give "REPLACE INTO
            ' SV5_Shear_Triaxial (A,B) VALUES (a,b);".
            sqlQueryString = sqlQueryString & colString.Substring(0, colString.Length - 1) & ")" & " VALUES (" & valuesString.Substring(0, valuesString.Length - 1) & ");"

            If sqlQueryString <> "" Then
                ' On the cloud path the statement is returned through SqlOutput and not run; on
                ' the other path, success depends on DBModify reporting it.
                If isSVCloud Then
                    SqlOutput = sqlQueryString
                    Return True
                Else
                    If DBController.Instance.DBModify(sqlQueryString) Then
                        Return True
                    End If
                End If
            End If

            'No data to save.
            Return False

        Catch ex As Exception
            ' Failures here return False without the logging done when loading.
            Return False
        End Try

    End Function


End Class
End Namespace
