' Wraps common OleDb database tasks as shared helpers that work on a connection and SQL text
' passed in by the caller. The command helpers open a closed connection themselves and close it
' again when they finish. They show errors in a message box titled with the translated function
' name rather than throwing. ExecuteOneRowSaveAs copies matching rows under new key values through
' a data adapter and command builder. CompactAccessDB compacts an Access file through the JRO COM
' engine and moves the compacted file into the original's place.
Imports System.Data.OleDb
Imports System.IO

Namespace SYMENIAUtilities
Public Class DBFunctions
    ''' <summary>
    ''' Runs one non-query statement inside its own transaction and returns True only after the
    ''' commit succeeds. Any failure rolls back a transaction that was started and returns False.
    ''' </summary>
    Public Shared Function ExecuteSQLCmdTransaction(ByVal sqlConn As OleDbConnection, ByVal sql As String, ByVal funcName As String) As Boolean

        Dim bSuccess As Boolean = False
        Dim objTransaction As OleDbTransaction = Nothing
        Try
            If sqlConn.State = ConnectionState.Closed Then
                sqlConn.Open()
            End If

            Dim cmd As OleDbCommand = New OleDbCommand(sql, sqlConn)
            objTransaction = sqlConn.BeginTransaction()
            cmd.Transaction = objTransaction
            cmd.ExecuteNonQuery()
            objTransaction.Commit()
            bSuccess = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate(funcName), MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' The transaction is still Nothing when opening the connection or beginning the
            ' transaction failed, so there is nothing to roll back in that case.
            If objTransaction IsNot Nothing Then objTransaction.Rollback()
            bSuccess = False
        Finally
            ' Closes the connection even when the caller passed it in already open, so a caller
            ' that goes on using the connection has to reopen it.
            sqlConn.Close()
        End Try
        Return bSuccess
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when that value is DBNull. It also
    ''' returns Nothing after showing the error when the query fails.
    ''' </summary>
    Public Shared Function ExecuteSQLCmdGetScalar(ByVal sqlConn As OleDbConnection, ByVal sql As String, ByVal funcName As String) As Object
        Dim result As Object
        Try
            If sqlConn.State = ConnectionState.Closed Then
                sqlConn.Open()
            End If
            Dim command As New OleDbCommand(sql, sqlConn)
            result = command.ExecuteScalar()
            If Not IsDBNull(result) Then
                Return result
            Else
                Return Nothing
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate(funcName), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            sqlConn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Replaces the caller's table through the ByRef argument with a new one filled from the query.
    ''' Nothing here catches exceptions, so adapter errors reach the caller and True is the only
    ''' value returned. The adapter opens a closed connection for the fill and closes it again.
    ''' </summary>
    Public Shared Function ExecuteSQLCmdFillDataTable(ByVal sqlConn As OleDbConnection, ByVal sql As String, ByVal funcName As String, ByRef sqlDataTable As DataTable) As Boolean
        Dim adapter As OleDbDataAdapter = New OleDbDataAdapter(sql, sqlConn)
        sqlDataTable = New DataTable
        adapter.Fill(sqlDataTable)
        adapter.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Copies every row whose key fields equal the old values (value01 to value03) into new rows
    ''' that carry the new values (value11 to value13), then inserts them. Field 1 is required,
    ''' fields 2 and 3 are used only when their names are not empty, and field 3 is compared as an
    ''' integer.
    ''' </summary>
    Public Shared Function ExecuteOneRowSaveAs(ByVal sqlConn As OleDbConnection, ByVal strTableName As String,
                                      ByVal strFieldName1 As String, ByVal strFieldName2 As String, ByVal strFieldName3 As String,
                                      ByVal value01 As String, ByVal value02 As String, ByVal value03 As Integer,
                                      ByVal value11 As String, ByVal value12 As String, ByVal value13 As Integer) As Boolean

        ExecuteOneRowSaveAs = False
        Dim selectCommand As String
        Dim oleDBDAdapter As OleDb.OleDbDataAdapter
        Dim oleDbdataSet As DataSet
        Dim rowCountIn As Integer
        Dim columnCountIn As Integer
        Dim newRowOut As DataRow

        Try
            If strTableName = "" Then
                Return False
            End If

            ' Example: fields "Name", "" and "Ver" on table T give SELECT [Name], [Ver], * FROM
            ' [T] WHERE [T].[Name]=? AND [T].[Ver]=?.
            selectCommand = " SELECT [" & strFieldName1 & "]"
            If strFieldName2 <> "" Then
                selectCommand = selectCommand & ", [" & strFieldName2 & "]"
            End If
            If strFieldName3 <> "" Then
                selectCommand = selectCommand & ", [" & strFieldName3 & "]"
            End If
            selectCommand = selectCommand & ", * "
            selectCommand = selectCommand & " FROM [" & strTableName & "]"
            selectCommand = selectCommand & " WHERE [" & strTableName & "].[" & strFieldName1 & "]=?"
            If strFieldName2 <> "" Then
                selectCommand = selectCommand & " AND [" & strTableName & "].[" & strFieldName2 & "]=?"
            End If
            If strFieldName3 <> "" Then
                selectCommand = selectCommand & " AND [" & strTableName & "].[" & strFieldName3 & "]=?"
            End If

            oleDBDAdapter = New OleDb.OleDbDataAdapter(selectCommand, sqlConn)
            ' OleDb binds ? placeholders by position and not by name, so parameters are added in
            ' the same order and under the same conditions as the WHERE clauses. For the example
            ' above that is value01 and then value03. A Nothing string is sent as an empty string.
            oleDBDAdapter.SelectCommand.Parameters.AddWithValue("@value01", If(value01, ""))
            If strFieldName2 <> "" Then
                oleDBDAdapter.SelectCommand.Parameters.AddWithValue("@value02", If(value02, ""))
            End If
            If strFieldName3 <> "" Then
                oleDBDAdapter.SelectCommand.Parameters.AddWithValue("@value03", value03)
            End If
            oleDbdataSet = New DataSet
            ' Loading the source schema first gives the table its primary key, which the command
            ' builder needs to generate update and delete commands.
            oleDBDAdapter.FillSchema(oleDbdataSet, SchemaType.Source, strTableName)
            oleDBDAdapter.Fill(oleDbdataSet, strTableName)

            ' The loop's upper bound is evaluated once, so rows added inside the loop are not
            ' visited again.
            For rowCountIn = 0 To oleDbdataSet.Tables(strTableName).Rows.Count - 1
                newRowOut = oleDbdataSet.Tables(strTableName).NewRow

                ' Columns are copied by position before the key fields are overwritten, so every
                ' non-key value matches the source row.
                For columnCountIn = 0 To (oleDbdataSet.Tables(strTableName).Columns.Count - 1)
                    newRowOut.Item(columnCountIn) = oleDbdataSet.Tables(strTableName).Rows(rowCountIn).Item(columnCountIn)
                Next

                newRowOut.Item(strFieldName1) = value11
                If strFieldName2 <> "" Then
                    newRowOut.Item(strFieldName2) = value12
                End If
                If strFieldName3 <> "" Then
                    newRowOut.Item(strFieldName3) = value13
                End If
                oleDbdataSet.Tables(strTableName).Rows.Add(newRowOut)
            Next

            ' When no row matched, nothing is sent to the database and the method returns True.
            If oleDbdataSet.Tables(strTableName).Rows.Count > 0 Then
                Dim cb As OleDb.OleDbCommandBuilder = New OleDb.OleDbCommandBuilder(oleDBDAdapter)
                cb.QuotePrefix = "["
                cb.QuoteSuffix = "]"
                oleDBDAdapter.UpdateCommand = cb.GetUpdateCommand()
                oleDBDAdapter.InsertCommand = cb.GetInsertCommand()
                oleDBDAdapter.DeleteCommand = cb.GetDeleteCommand()
                ' Only the added rows are sent. Rows that fail to insert are skipped with RowError
                ' set, and the method then returns False.
                oleDBDAdapter.ContinueUpdateOnError = True
                oleDBDAdapter.Update(oleDbdataSet, strTableName)
            End If
            oleDBDAdapter.Dispose()

            ' True unless some inserted row was marked with an error during the update.
            ExecuteOneRowSaveAs = Not oleDbdataSet.Tables(strTableName).HasErrors
        Catch ex As Exception
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("ErrorInUpdatingValuesInTable--") & strTableName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ExecuteOneRowSaveAs = False
        End Try
    End Function

    ''' <summary>
    ''' This function compacts the specified mdb file.
    ''' </summary>
    ''' <param name="mdbPathAndNameToBeCompacted"></param>
    ''' <remarks></remarks>
    Public Shared Sub CompactAccessDB(ByVal mdbPathAndNameToBeCompacted As String)
        Dim oJet As Object = Nothing
        Try
            Dim oParams As Object() = Nothing

            'Define compact process
            Dim strTmpBase As String = System.IO.Path.GetTempFileName
            ' The temporary file is deleted and a suffix is appended so that the compaction target
            ' names no existing file. The engine writes the compacted copy there.
            File.Delete(strTmpBase)
            Dim strTmp As String = strTmpBase & "FOO"
            ' Both paths are turned into connection strings, the source first and the destination
            ' second, in the argument order CompactDatabase takes.
            oParams = New Object(1) {GlobalSettings.DBConnectionString(mdbPathAndNameToBeCompacted), GlobalSettings.DBConnectionString(strTmp)}

            'Compact Database
            oJet = Activator.CreateInstance(Type.GetTypeFromProgID("JRO.JetEngine"))
            Dim objType As Type = oJet.GetType()
            ' The engine is late-bound through its ProgID and called by reflection, so the build
            ' needs no interop reference.
            objType.InvokeMember("CompactDatabase", System.Reflection.BindingFlags.InvokeMethod, Nothing, oJet, oParams)

            'Replace the source db file with the compacted db file
            File.Delete(mdbPathAndNameToBeCompacted)
            ' The original file is deleted before the move. If the move fails, the compacted copy
            ' exists only at the temporary path.
            File.Move(strTmp, mdbPathAndNameToBeCompacted)

        Catch ex As Exception
            ' Errors reach the caller, and the COM object is still released in Finally.
            Throw ex
        Finally
            If oJet IsNot Nothing Then Runtime.InteropServices.Marshal.ReleaseComObject(oJet)
            oJet = Nothing
        End Try
    End Sub
End Class
End Namespace
