' Keeps one SQLite connection per instance for the database that holds the PM_ tables, and wraps
' reads, writes and schema upkeep around it. The constructors create the folder and file if they
' are missing, then pick a connect routine; for SVMANAGER they also build the tables. DBSelect,
' DBSelectWithDataTable and DBModify share the SQLconnect and SQLcommand fields, reopen through
' DBConnect when the connection is closed or broken, and mostly report failure by returning
' Nothing or False. CreatePMTables creates missing tables and PM_View_ModelList, then runs
' PatchExistingDatabase, which upgrades older files one column at a time, and AddTableTriggers,
' which installs change-stamp triggers. Shared helpers test, set or change the file password from
' GlobalSettings and rewrite UNC paths before they reach a connection string.
Imports System.Data.SQLite
Imports System.IO
Namespace SYMENIAUtilities
''' <summary>
''' Holds one connection per instance. DBPath is fixed at construction, and each reconnect reopens
''' that same file with a new SQLiteConnection object instead of reusing the old one.
''' </summary>
Public Class SQLiteDBFunctions

    ''' <summary>
    ''' Public so callers can run their own commands on this connection. DBConnect, DBConnect_SV5
    ''' and DBConnect_Distr5 each assign a new SQLiteConnection here, so a reference a caller took
    ''' earlier may no longer be the current connection.
    ''' </summary>
    Public SQLconnect As SQLiteConnection
    ''' <summary>
    ''' Scratch command field. DBSelect, DBModify and the two probing connect routines overwrite it
    ''' on each call and dispose it when they finish, so it carries no useful state between calls.
    ''' </summary>
    Public SQLcommand As SQLiteCommand
    ''' <summary>
    ''' Set only by the two constructors that take a path. DBConnect reopens from it, so an instance
    ''' made with the empty constructor has no file to reconnect to.
    ''' </summary>
    Private DBPath As String
    ''' <summary>
    ''' Counts failed attempts across DBConnect_SV5 and DBConnect_Distr5 on this instance. The code
    ''' here only ever increments it, so once it passes 10, every later call to either routine
    ''' closes the connection instead of trying again.
    ''' </summary>
    Dim RetryCount As Integer = 0
    ''' <summary>
    ''' Set and read only by the second constructor, where it chooses DBConnect_Distr5 over
    ''' DBConnect_SV5.
    ''' </summary>
    Private IsDistrDB As Boolean = False
    ''' <summary>
    ''' Leaves DBPath, SQLconnect and SQLcommand unset. The query methods read SQLconnect.State
    ''' first, so an instance made this way needs SQLconnect assigned through the public field
    ''' before any of them is called.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' open user software SQLite
    ''' </summary>
    ''' <param name="dbpath">SQLite file path</param>
    ''' <param name="SoftwareID"></param>
    ''' <remarks></remarks>
    Public Sub New(dbpath As String, SoftwareID As GlobalSettings.SYMENIA_SOFTWARE)
        Try
            ' The folder is created first so a brand-new path works, because File.Create on the
            ' next line throws when the folder is missing.
            If Not Directory.Exists(Path.GetDirectoryName(dbpath)) Then Directory.CreateDirectory(Path.GetDirectoryName(dbpath))
            ' File.Create returns an open FileStream. Disposing it at once releases the handle so
            ' SQLite can open the new zero-length file, which SQLite treats as an empty database.
            If Not File.Exists(dbpath) Then File.Create(dbpath).Dispose()
            ' DBPath must be set before DBConnect runs, because DBConnect builds the connection
            ' string from it.
            Me.DBPath = dbpath
            ' DBConnect chooses its route from GlobalSettings.SoftwareID, not from the SoftwareID
            ' argument; the argument only decides the table setup below.
            DBConnect()
            ' Only SVMANAGER gets the PM_ tables, the view, the schema patches and the triggers.
            ' Other software gets an open connection to whatever the file already holds.
            If SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER Then
                'Create tables if not exist.
                CreatePMTables()
            End If
        Catch ex As Exception
            ' Any exception from the folder, file or connect steps ends here after a message box.
            ' The constructor still completes, with SQLconnect in whatever state the failure left
            ' it.
            MessageBox.Show("Exception when open exiting SQLite file, Try to reset a new DB file." & vbCrLf & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Open the SVPM file
    ''' </summary>
    ''' <param name="dbpath"></param>
    ''' <param name="IsDistr"></param>
    Public Sub New(dbpath As String, IsDistr As Boolean)
        Try
            If Not Directory.Exists(Path.GetDirectoryName(dbpath)) Then Directory.CreateDirectory(Path.GetDirectoryName(dbpath))
            If Not File.Exists(dbpath) Then File.Create(dbpath).Dispose()
            Me.DBPath = dbpath
            IsDistrDB = IsDistr
            ' True opens with the stored password on every attempt and skips the UNC rewrite.
            ' False goes through DBConnect_SV5 whatever GlobalSettings.SoftwareID is. Unlike the
            ' first constructor, this one never calls CreatePMTables.
            If IsDistrDB Then
                DBConnect_Distr5()
            Else
                DBConnect_SV5()
            End If
        Catch ex As Exception
            MessageBox.Show("Exception when open exiting SQLite file, Try to reset a new DB file." & vbCrLf & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' This is the reopen point for DBSelect, DBSelectWithDataTable and DBModify whenever the
    ''' connection is Closed or Broken. It does not look at IsDistrDB. For software other than
    ''' RENLELOR it opens DBPath directly, with no password, no UNC rewrite and no probe.
    ''' </summary>
    Public Sub DBConnect()
        ' For RENLELOR this hands off to DBConnect_SV5, so a reconnect there also probes the file,
        ' may set the password, applies the UNC rewrite and counts toward RetryCount.
        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.RENLELOR Then
            DBConnect_SV5()
        Else
            SQLconnect = New SQLiteConnection
            SQLconnect.ConnectionString = "Data Source=" & DBPath & ";"
            ' Open failures are not caught here. They propagate to the caller; for DBSelect,
            ' DBSelectWithDataTable and DBModify that means their own Catch blocks.
            SQLconnect.Open()
        End If
    End Sub
    ' New.
    Public Sub DBConnect_SV5()
        ' With more than 10 recorded failures the routine closes the connection and returns
        ' without a new attempt. Each RENLELOR retry re-enters through DBConnect, so this check is
        ' what ends that recursion.
        If RetryCount > 10 Then
            Close()
            Exit Sub
        Else
            Try
                ' A fresh connection object is made for each attempt, so a connection that failed
                ' to open on an earlier attempt is not reused.
                SQLconnect = New SQLiteConnection
                ' The path goes through UpdateDatabasePathWithNetworkDrive first. For example,
                ' \\host\dir\a.db3 becomes \\\\host\dir\a.db3 before it reaches the connection
                ' string.
                SQLconnect.ConnectionString = "Data Source=" & UpdateDatabasePathWithNetworkDrive(DBPath) & ";"
                ' The password is set only for RENLELOR with the flag on. For other software the
                ' file is opened without a key even when the flag says it is encrypted.
                If GlobalSettings.IsSQLiteDatabaseFileEncrypted AndAlso GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.RENLELOR Then
                    ' SetPassword is called before Open so that the key applies to this
                    ' connection.
                    SQLconnect.SetPassword(GlobalSettings.SQLitePassword)
                End If
                SQLconnect.Open()
                SQLcommand = SQLconnect.CreateCommand
                ' Opening the connection does not read the file, so this query on sqlite_master is
                ' the first real read. A wrong or missing key therefore fails here and lands in
                ' the Catch below, not in some later query.
                SQLcommand.CommandText = "SELECT name FROM sqlite_master;"
                SQLcommand.ExecuteReader()
                ' Exit Sub inside a Try still runs the Finally block, so the probe command is
                ' disposed on success as well.
                Exit Sub
            Catch ex As Exception
                ' The retry is chosen by the exception's message text, not by its error code. Any
                ' other failure skips the retry and leaves the connection as the failed attempt
                ' left it.
                If ex.Message.Contains("file is encrypted") Then
                    ' Flipping the global flag makes the next attempt use the opposite mode: a
                    ' keyless open that reports encryption is retried with the password, and an
                    ' open with the password that reports it is retried without. The flag lives in
                    ' GlobalSettings, so other code reading IsSQLiteDatabaseFileEncrypted sees the
                    ' flipped value.
                    GlobalSettings.IsSQLiteDatabaseFileEncrypted = Not GlobalSettings.IsSQLiteDatabaseFileEncrypted
                    ' Each flip counts toward the limit checked at the top. After 11 flips
                    ' RetryCount is 11, and the next entry closes the connection.
                    RetryCount += 1
                    ' The retry goes through DBConnect, which comes back here only for RENLELOR.
                    ' For other software the second attempt is a plain open with no password and
                    ' no probe.
                    DBConnect()
                End If
                ' Reached after any failure, whether or not a retry ran. The caller gets no return
                ' value, so only SQLconnect.State shows the outcome.
                Exit Sub
            Finally
                SQLcommand.Dispose()
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Opens DBPath with the GlobalSettings password on every attempt and retries on any exception,
    ''' not only on encryption errors. It never touches IsSQLiteDatabaseFileEncrypted.
    ''' </summary>
    Public Sub DBConnect_Distr5()
        ' RetryCount starts at 0, so a file that never opens is tried 11 times, with RetryCount 0
        ' through 10. The twelfth entry sees 11, shows the message and closes.
        If RetryCount > 10 Then
            MessageBox.Show("Try to connect the SQLite over 10 times.")
            Close()
            Exit Sub
        Else

            Try
                SQLconnect = New SQLiteConnection
                ' DBPath goes into the connection string as stored, without
                ' UpdateDatabasePathWithNetworkDrive.
                SQLconnect.ConnectionString = "Data Source=" & DBPath & ";"
                SQLconnect.SetPassword(GlobalSettings.SQLitePassword)
                SQLconnect.Open()
                SQLcommand = SQLconnect.CreateCommand
                SQLcommand.CommandText = "SELECT name FROM sqlite_master;"
                ' As in DBConnect_SV5, this read on sqlite_master is what surfaces a key mismatch
                ' during connect.
                SQLcommand.ExecuteReader()
                Exit Sub
            Catch ex As Exception

                ' Every failure counts and retries at once, with no wait, so all 11 attempts run
                ' back to back.
                RetryCount += 1
                DBConnect_Distr5()
                Exit Sub
            Finally
                SQLcommand.Dispose()
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Returns every row of Query as a String array in column order, or Nothing when the query
    ''' fails. An empty result gives an empty list rather than Nothing, so callers can tell "no
    ''' rows" from "failed".
    ''' </summary>
    Public Function DBSelect(Query As String) As List(Of String())

        Try
            Dim ListData As New List(Of String())

            'Check if the connection is live.
            If SQLconnect.State = ConnectionState.Closed OrElse
               SQLconnect.State = ConnectionState.Broken Then
                DBConnect()
            End If

            ' CreateCommand binds the command to the current connection, which may be the one just
            ' reopened above.
            SQLcommand = SQLconnect.CreateCommand

            SQLcommand.CommandText = Query
            ' Using closes the reader even when Read or a column conversion throws, so no reader
            ' stays open on the connection.
            Using X As SQLiteDataReader = SQLcommand.ExecuteReader


            While X.Read()
                ' ColCount is taken per row from FieldCount. VB array bounds are inclusive, so for
                ' three columns ColCount is 2 and DataRecord holds indexes 0 to 2.
                Dim ColCount As Integer = X.FieldCount - 1
                Dim DataRecord(ColCount) As String
                For Col As Integer = 0 To ColCount
                    ' ToString turns every value into text. A NULL column (DBNull) becomes an
                    ' empty string, and numbers are formatted with the current culture, so callers
                    ' convert values back themselves.
                    DataRecord(Col) = X(Col).ToString
                Next
                ListData.Add(DataRecord)
            End While
            End Using
            ' Disposed here only on the success path; the Catch blocks below dispose it on
            ' failure.
            SQLcommand.Dispose()
            Return ListData
        Catch ex As System.Data.SQLite.SQLiteException
            ' For this error code the connection is closed as well. The next DBSelect,
            ' DBSelectWithDataTable or DBModify then sees State Closed and reopens through
            ' DBConnect. Any other SQLiteException leaves the connection open.
            If ex.ErrorCode = -2147467259 Then
                SQLcommand.Dispose()
                Close()
            Else
                SQLcommand.Dispose()
            End If

            ' Nothing, not an empty list, marks a failed query. Code that loops over the result
            ' without checking throws NullReferenceException; in CreatePMTables that exception
            ' ends in its own Catch.
            Return Nothing
        Catch ex As Exception
            ' Only non-SQLite exceptions show a message box; the SQLite errors above return
            ' without one. The message text comes from the translation table under the key
            ' QueryDB.
            MessageBox.Show(GlobalSettings.Language.Translate("QueryDB", Nothing, Nothing, Nothing, Nothing, Nothing) & vbCrLf & ex.ToString)
            SQLcommand.Dispose()
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Follows the same reconnect path as DBSelect, but fills a DataSet through a data adapter so
    ''' column names and types are kept. Callers read typed values, such as Integer counts and Guid
    ''' columns, from the returned table.
    ''' </summary>
    Public Function DBSelectWithDataTable(Query As String) As DataTable
        Try
            Dim dtOutput As New DataSet
            'Check if the connection is live, otherwise re connect.
            If SQLconnect.State = ConnectionState.Closed OrElse
               SQLconnect.State = ConnectionState.Broken Then
                DBConnect()
            End If
            ' The adapter builds its own command on SQLconnect, so this query does not run through
            ' the SQLcommand field.
            Dim cmdOutput As New SQLite.SQLiteDataAdapter(Query, SQLconnect)


            ' Reset on a new DataSet has nothing to clear. Fill then adds one DataTable for each
            ' result set.
            dtOutput.Reset()
            cmdOutput.Fill(dtOutput)
            ' Only the first result set is returned; a Query holding several SELECTs loses the
            ' others.
            Return dtOutput.Tables(0)
        Catch ex As System.Data.SQLite.SQLiteException
            ' Same close rule for this error code as in DBSelect, so the next query reopens the
            ' connection.
            If ex.ErrorCode = -2147467259 Then
                SQLcommand.Dispose()
                Close()
            Else
                SQLcommand.Dispose()
            End If

            Return Nothing
        Catch ex As Exception
            SQLcommand.Dispose()
            ' Unlike DBSelect, no message box is shown here; every failure returns Nothing
            ' quietly.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs Query for its side effects. Returns True unless execution throws or reports a negative
    ''' row count; with isNeedCommit set, the text is wrapped in a single transaction.
    ''' </summary>
    Public Function DBModify(Query As String, Optional isNeedCommit As Boolean = True) As Boolean
        Try

            If SQLconnect.State = ConnectionState.Closed OrElse
               SQLconnect.State = ConnectionState.Broken Then
                DBConnect()
            End If
            ' A new command object is put on the field for each call; the Dispose below releases
            ' it before the result is judged.
            SQLcommand = SQLconnect.CreateCommand
            If isNeedCommit Then
                ' With isNeedCommit set, the whole text runs in one transaction, so
                ' multi-statement scripts such as a view drop and create apply together. Query's
                ' last statement is closed before "COMMIT;" whether or not it ends with a semicolon. Pass
                ' False when the text controls its own transaction, because a second BEGIN fails.
                SQLcommand.CommandText = "BEGIN; " & Query.TrimEnd().TrimEnd(";"c) & "; COMMIT;"
            Else
                ' Without the wrapping, each statement in Query runs in autocommit mode unless
                ' Query itself opens a transaction.
                SQLcommand.CommandText = Query
            End If

            'Execute insert query
            Dim NumRec As Integer = SQLcommand.ExecuteNonQuery()
            SQLcommand.Dispose()

            ' Only a negative count is treated as failure. Zero affected rows, as from an UPDATE
            ' that matches nothing, still returns True.
            If NumRec < 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As System.Data.SQLite.SQLiteException

            ' This message means a BEGIN ran while a transaction was already open on this
            ' connection. The call waits 2000 ms, sends the same Query again with the same
            ' commit wrapping and returns its result. Thread.Sleep blocks the calling thread for
            ' the whole wait.
            If ex.ErrorCode = 1 Then
                If ex.Message.Contains("cannot start a transaction within a transaction") Then
                    Threading.Thread.Sleep(2000)
                    Return DBModify(Query, isNeedCommit)
                Else
                    ' Any other message with this error code closes the connection, and the next
                    ' call reopens it through DBConnect.
                    SQLcommand.Dispose()
                    Close()
                End If
            Else
                ' Errors with any other code leave the connection open.
                SQLcommand.Dispose()
                ' A wrapped batch that failed after its BEGIN is rolled back, so the next call can
                ' begin its own transaction.
                If isNeedCommit AndAlso Not SQLconnect.AutoCommit Then
                    Using rollback As New SQLiteCommand("ROLLBACK;", SQLconnect)
                        rollback.ExecuteNonQuery()
                    End Using
                End If
            End If

            ' Every SQLite failure that is not retried returns False.
            Return False
        Catch ex As Exception
            ' Other exceptions also return False, with no message shown.
            SQLcommand.Dispose()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Closes the connection but keeps the SQLconnect object, so the query methods see State Closed
    ''' and reopen through DBConnect on their next call.
    ''' </summary>
    Public Sub Close()
        SQLconnect.Close()
    End Sub
    ''' <summary>
    ''' Replace ' to ''.
    ''' </summary>
    ''' <param name="keyWord"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function sqliteEscape(keyWord As String) As String

        ' Doubles each single quote so the text can sit inside a '...' SQL literal: it's becomes
        ' it''s. A Nothing argument throws.
        keyWord = keyWord.Replace("'", "''")

        Return keyWord
    End Function

#Region "encrypt decrypt SQLiteDB"
    ''' <summary>
    ''' Tests whether DBPath can be read without a key. It opens its own short-lived connection with
    ''' no password and reads sqlite_master; neither this instance's connection nor GlobalSettings
    ''' is touched.
    ''' </summary>
    Public Shared Function IsSQLiteFileEncrypted(DBPath As String) As Boolean
        Dim SQLconnect As SQLiteConnection = Nothing
        Dim SQLcommand As SQLiteCommand = Nothing
        Try
            SQLconnect = New SQLiteConnection
            ' Applies the UNC rewrite, as DBConnect_SV5 and the other shared helpers do.
            SQLconnect.ConnectionString = "Data Source=" & UpdateDatabasePathWithNetworkDrive(DBPath) & ";"
            SQLconnect.Open()
            SQLcommand = SQLconnect.CreateCommand
            SQLcommand.CommandText = "SELECT name FROM sqlite_master;"
            SQLcommand.ExecuteReader()
            ' The file could be read without a key, so the result is False.
            Return False
        Catch ex As Exception
            ' Only an error whose message contains "not a database" counts as encrypted. A lock or
            ' any other error falls through to Exit Function, which returns the Boolean default,
            ' False.
            If ex.Message.Contains("not a database") Then
                Return True
            End If
            Exit Function
        Finally
            ' The Finally runs on all three exits and closes the probe connection, so the file is
            ' free for the caller to open.
            If SQLcommand IsNot Nothing Then SQLcommand.Dispose()
            If SQLconnect IsNot Nothing Then SQLconnect.Close()
        End Try
    End Function
    ''' <summary>
    ''' Sets the GlobalSettings password on a file that currently opens without a key. A missing
    ''' file is skipped and every exception is swallowed, so the caller gets no signal;
    ''' IsSQLiteFileEncrypted can check the result afterwards.
    ''' </summary>
    Public Shared Sub EncryptSQLiteFile(DBFile As String)
        Dim SQLconnect As SQLiteConnection = Nothing
        Try
            If File.Exists(DBFile) Then
                SQLconnect = New SQLiteConnection
                SQLconnect.ConnectionString = "Data Source=" & UpdateDatabasePathWithNetworkDrive(DBFile) & ";"
                SQLconnect.Open()
                ' Calling ChangePassword on a connection opened without a key encrypts the
                ' existing file with the given password.
                SQLconnect.ChangePassword(GlobalSettings.SQLitePassword)
            End If
        Catch ex As Exception
            If ex.Message.Contains("not a database") Then

            End If
        Finally
            ' The connection is closed in Finally whether or not ChangePassword succeeded.
            If SQLconnect IsNot Nothing Then
                SQLconnect.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Opens the file with the GlobalSettings password and calls ChangePassword on it. There is no
    ''' Try here, so, unlike in EncryptSQLiteFile, a wrong password or a locked file throws out to
    ''' the caller.
    ''' </summary>
    Public Shared Sub DecryptSQLiteFile(DBFile As String)
        If File.Exists(DBFile) Then
            Dim SQLconnect As New SQLiteConnection
            SQLconnect.ConnectionString = "Data Source=" & UpdateDatabasePathWithNetworkDrive(DBFile) & ";"
            ' SetPassword comes before Open, as in DBConnect_SV5, so the key applies to this
            ' connection.
            SQLconnect.SetPassword(GlobalSettings.SQLitePassword)
            SQLconnect.Open()
            SQLconnect.ChangePassword("")
            SQLconnect.Close()
        End If
    End Sub
    ''' <summary>
    ''' Since add the network driver space, need change the "\\servername\share" to "\\\servername\share"
    ''' </summary>
    ''' <param name="DBPath"></param>
    ''' <returns></returns>
    Public Shared Function UpdateDatabasePathWithNetworkDrive(DBPath As String) As String
        Try
            ' Nothing or an empty path returns an empty string instead of throwing.
            If String.IsNullOrEmpty(DBPath) Then Return ""

            ' A path counts as UNC when it starts with exactly two separators. On Windows,
            ' \\host\dir\a.db3 matches, while C:\a.db3 and any path that already starts with three
            ' separators are returned unchanged.
            If DBPath(0) = Path.DirectorySeparatorChar AndAlso
               DBPath(1) = Path.DirectorySeparatorChar AndAlso
               DBPath(2) <> Path.DirectorySeparatorChar Then
                ' Two separators are prepended, so the result starts with four: \\host\dir\a.db3
                ' becomes \\\\host\dir\a.db3.
                Return Path.DirectorySeparatorChar & Path.DirectorySeparatorChar & DBPath
            Else
                Return DBPath
            End If
        Catch ex As Exception
            ' A path such as \ or \\ starts with separators but is too short, so one of the index
            ' reads throws; the Catch returns the input unchanged.
            Return DBPath
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Brings an SVMANAGER database up to the full schema. It lists existing tables and views,
    ''' creates each missing PM_ table and the view, then patches columns and adds triggers. Each
    ''' CREATE runs as its own DBModify transaction, and the first failure returns False and leaves
    ''' later tables uncreated. A rerun continues from there, because only missing names are
    ''' created.
    ''' </summary>
    Private Function CreatePMTables() As Boolean
        Dim tSQL As String = ""
        Try

            Dim hasTableList As New List(Of String)

            ' Views are listed too, so an existing PM_View_ModelList is not created again.
            ' List.Contains compares names case-sensitively, so the names must match exactly as
            ' written below.
            tSQL = "SELECT name FROM sqlite_master WHERE type in ('table','view');"
            ' If DBSelect fails it returns Nothing and the For Each throws. The Catch below then
            ' closes the connection and returns False.
            Dim tData As List(Of String()) = DBSelect(tSQL)
            For Each iData As String() In tData
                hasTableList.Add(iData(0))
            Next
            'Create Table.
            If Not hasTableList.Contains("PM_Applications") Then
                'Create Application Table.
                tSQL = "CREATE TABLE [PM_Applications] ( [Application_ID] INTEGER PRIMARY KEY, [Application_Name] VARCHAR(20) NOT NULL, [Application_Description] TEXT) ;"
                ' PM_Applications is seeded only when the table itself is created. A file that
                ' already has the table gets no rows for enum members added later.
                If Not DBModify(tSQL) Then Return False

                'Write the application ID and Names.
                For Each iApplication As GlobalSettings.SYMENIA_SOFTWARE In [Enum].GetValues(GetType(GlobalSettings.SYMENIA_SOFTWARE))
                    ' Inserts one row per SYMENIA_SOFTWARE member, with the enum's numeric value
                    ' as Application_ID and its name as Application_Name. Each insert is its own
                    ' transaction, and the first failed insert stops creation here.
                    tSQL = "INSERT INTO PM_Applications VALUES(" & iApplication & ", '" & iApplication.ToString & "', null) ;"
                    If Not DBModify(tSQL) Then Return False
                Next

            End If
            ' Model_GUID plus Model_ApplicationID is the key, so one model can have one row per
            ' application.
            If Not hasTableList.Contains("PM_ModelProcess") Then
                'Create Model Process Table.
                tSQL = "CREATE TABLE [PM_ModelProcess] ( [Model_GUID] GUID Not Null, [Model_ApplicationID] INTEGER NOT NULL, constraint pk_t2 primary key (Model_GUID,Model_ApplicationID));"
                If Not DBModify(tSQL) Then Return False
            End If

            ' This CREATE holds only part of the current column set. Columns such as
            ' Model_MinAuthorLevel, Model_Project_Sequence, Model_Group_GUID and Model_SlopeMinFOS
            ' come from PatchExistingDatabase, which runs next even on a new file. A new column
            ' therefore needs a patch step, not just an edit to this statement.
            If Not hasTableList.Contains("PM_Models") Then
                'Create Models Table.
                tSQL = "CREATE TABLE [PM_Models] ( [Model_GUID] GUID NOT NULL,  [Model_ID] TEXT NOT NULL,  " &
                    "[Model_Project_GUID] GUID NOT NULL,  [Model_Title] TEXT,  [Model_ApplicationID] INTEGER, " &
                    "[Model_Origin] [VARCHAR(20)],  [Model_System] [VARCHAR(20)], [Model_isTransient] Boolean, " &
                    "[Model_FilePathAndName] TEXT,  [Model_ForVerification] Boolean, " &
                    "[Model_NumVerificationGraphs] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_NumVerResults_ExternalData] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_NumVerResults_Flux] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_NumVerResults_BoundaryFlux] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_NumVerResults_SurfaceFlux] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_NumVerResults_Well] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_NumVerResults_Tunnel] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_NumVerResults_PointHistory] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_NumVerResults_Range] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_NumVerResults_PointHistory_Primary] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_NumVerResults_Range_Primary] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_NumVerResults_PZHistory] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_NumVerResults_ClimateHistory] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_NumVerResults_Review] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_MaterialPropertyVerificationApplicable] Boolean, [Model_TutorialManual] Boolean, " &
                    "[Model_VerificationManual] Boolean,  [Model_ExampleManual] Boolean, " &
                    "[Model_FEMVerificationReference] INTEGER, [Model_NotValidFlexPDEStudent] Boolean, " &
                    "[Model_DistributionModel] Boolean, [Model_Description] TEXT, [Model_Keywords] TEXT, " &
                    "[Model_Features] TEXT, [Model_Solver] INTEGER NOT NULL DEFAULT 0, " &
                    "[Model_CreateDate] DATETIME, [Model_Runtime] FLOAT, [Model_SlopeRuntime] FLOAT, " &
                    "[Model_AppVersion] [VARCHAR(50)], [Model_DateExecuated] DATETIME,  " &
                    "[Model_ModifyDate] DATETIME,  [Model_SVOnlineModelID] [VARCHAR(200)],  " &
                    "[Model_SVUserID] [VARCHAR(200)],  " &
                    "CONSTRAINT [sqlite_autoindex_PM_Models_1] PRIMARY KEY ([Model_GUID])); "

                If Not DBModify(tSQL) Then Return False
            End If
            ' Project_Sync defaults to -1. Project_Sequence is not created here; the patch adds it
            ' later with its own default of -1.
            If Not hasTableList.Contains("PM_Projects") Then
                'Create Projects Table.
                tSQL = "CREATE TABLE [PM_Projects] ([Project_GUID] GUID NOT NULL, [Project_ID] TEXT NOT NULL, " &
                    "[Project_Name] TEXT NOT NULL, [Project_Folder] TEXT NOT NULL, [Project_Description] TEXT, " &
                    "[Project_Sync] INT(1) NOT NULL DEFAULT (-1), " &
                    "[Project_NeedScan] TEXT,CONSTRAINT [] PRIMARY KEY ([Project_GUID]));"
                If Not DBModify(tSQL) Then Return False
            End If

            ' This table has no primary key, so one Project_ID can have several paths, told apart
            ' by Path_Order.
            If Not hasTableList.Contains("PM_ProjectPath") Then
                'Create Projects Path Table.
                tSQL = "CREATE TABLE [PM_ProjectPath] ( [Project_ID] VARCHAR(200) NOT NULL, [Project_Path] TEXT NOT NULL, [Path_Order] INTEGER NOT NULL, [IsEmpty] INT(1) NOT NULL DEFAULT (0));"
                If Not DBModify(tSQL) Then Return False
            End If

            ' Group_Project_GUID is created NOT NULL here. When the patch chain reaches the
            ' PM_Groups rebuild, it removes that constraint, so a new file ends up with the column
            ' nullable.
            If Not hasTableList.Contains("PM_Groups") Then
                'Create Group Table.
                tSQL = "CREATE TABLE [PM_Groups] ([Group_GUID] GUID NOT NULL, [Group_Project_GUID] GUID NOT NULL, [Group_Name] TEXT NOT NULL, [Group_Order] INTEGER NOT NULL, CONSTRAINT [] PRIMARY KEY ([Group_GUID]));"
                If Not DBModify(tSQL) Then Return False
            End If

            ' FilePath is the key, so each file appears once. AppID takes 12 when an insert leaves
            ' it out.
            If Not hasTableList.Contains("PM_RecentModels") Then
                'Create Recent Models Table.
                tSQL = "CREATE TABLE [PM_RecentModels] ([FilePath] VARCHAR(300), [ModelGUID] GUID NOT NULL, [AppID] INTEGER DEFAULT 12, [RootFolder] VARCHAR(300), [LastModifiedDate] DATETIME, CONSTRAINT [sqlite_autoindex_PM_RecentModels_1] PRIMARY KEY ([FilePath]));"
                If Not DBModify(tSQL) Then Return False
            End If

            ' No key and no rows; the table starts empty.
            If Not hasTableList.Contains("PM_Config") Then
                'Create Config Table.
                tSQL = "CREATE TABLE [PM_Config] ([PM_Version] VARCHAR(300), [PM_System] Text, [PM_Memo] Text);"
                If Not DBModify(tSQL) Then Return False
            End If

            ' FilePath is the key, so each folder is listed once. The patch later drops any add_,
            ' update_ and del_ triggers left on this table and on PM_SearchFolder.
            If Not hasTableList.Contains("PM_WatchingFolder") Then
                'Create Watching Folder Table.
                tSQL = "CREATE TABLE [PM_WatchingFolder] ([FilePath] VARCHAR(300), [Default_Folder] Boolean, CONSTRAINT [] PRIMARY KEY ([FilePath]));"
                If Not DBModify(tSQL) Then Return False
            End If

            If Not hasTableList.Contains("PM_SearchFolder") Then
                'Create Search Folder Table.
                tSQL = "CREATE TABLE [PM_SearchFolder] ([FilePath] VARCHAR(300), [Default_Folder] Boolean, CONSTRAINT [] PRIMARY KEY ([FilePath]));"
                If Not DBModify(tSQL) Then Return False
            End If

            ' One row per favourite model, keyed by its GUID.
            If Not hasTableList.Contains("PM_Favorite") Then
                'Create Favorite Table.
                tSQL = "CREATE TABLE [PM_Favorite]([ModelGUID] GUID PRIMARY KEY);"
                If Not DBModify(tSQL) Then Return False
            End If

            ' Group_GUID plus Model_GUID is the key, so a model appears at most once in each
            ' group.
            If Not hasTableList.Contains("PM_ModelGroup") Then
                'Create Model Group Table.
                tSQL = "CREATE TABLE [PM_ModelGroup]( [Group_GUID] GUID, [Model_GUID] GUID, [Model_Sequence] INT, [Status] VARCHAR(100), PRIMARY KEY([Group_GUID], [Model_GUID]));"
                If Not DBModify(tSQL) Then Return False
            End If

            ' ID is the key and the triggers write with REPLACE INTO, so the table keeps one row
            ' per ID: 1 for most tables and 2 for recent models. Each row holds the table name and
            ' the local time of the latest change.
            If Not hasTableList.Contains("PM_LastUpdatedTable") Then
                'Create Last Updated Table.
                tSQL = "CREATE TABLE [PM_LastUpdatedTable]( [ID] INT, [TableName] VARCHAR(100), [UpdateTime] DATETIME, PRIMARY KEY([ID]));"
                If Not DBModify(tSQL) Then Return False
            End If

            ' ModelObjectName is not part of this CREATE; PatchExistingDatabase adds it.
            If Not hasTableList.Contains("PM_ModelLink") Then

                tSQL = "CREATE TABLE [PM_ModelLink] ([ModelGUID] GUID NOT NULL, [ModelObjectGUID] GUID NOT NULL, [ModelObjectHASH] VCHAR(200), " & vbCrLf &
                    "[ParentGUID] GUID , [ParentObjectGUID] GUID , [ParentObjectHASH] VCHAR(200), " & vbCrLf &
                    "[LinkType] INTEGER NOT NULL DEFAULT 0, [IsParentOriginal] INTEGER NOT NULL DEFAULT 0," & vbCrLf &
                    "[ENABLE] INTEGER NOT NULL DEFAULT 0, PRIMARY KEY([ModelGUID], [ModelObjectGUID]));"
                If Not DBModify(tSQL) Then Return False

            End If
            'Create View Table.
            If Not hasTableList.Contains("PM_View_ModelList") Then

                ' Joins PM_Models, PM_Projects and PM_ModelProcess in the WHERE clause, so a model
                ' with no matching project row or no PM_ModelProcess row does not appear in the
                ' view. Patch steps later replace this definition with wider ones.
                tSQL = "CREATE VIEW [PM_View_ModelList] AS " &
            "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
            "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], m.[Model_ID], " &
            "m.[Model_GUID], " &
            "m.[Model_Title],m.[Model_ApplicationID], " &
            "m.[Model_Origin], m.[Model_System], " &
            "m.[Model_isTransient],m.[Model_FilePathAndName], " &
            "m.[Model_ForVerification], " &
            "m.[Model_NumVerificationGraphs], " &
            "m.[Model_NumVerResults_ExternalData]," &
            "m.[Model_NumVerResults_Flux], " &
            "m.[Model_NumVerResults_BoundaryFlux], " &
            "m.[Model_NumVerResults_SurfaceFlux], " &
            "m.[Model_NumVerResults_Well], " &
            "m.[Model_NumVerResults_Tunnel], " &
            "m.[Model_NumVerResults_PointHistory], " &
            "m.[Model_NumVerResults_Range], " &
            "m.[Model_NumVerResults_PointHistory_Primary], " &
            "m.[Model_NumVerResults_Range_Primary], " &
            "m.[Model_NumVerResults_PZHistory], " &
            "m.[Model_NumVerResults_ClimateHistory], " &
            "m.[Model_NumVerResults_Review], " &
            "m.[Model_MaterialPropertyVerificationApplicable], " &
            "m.[Model_TutorialManual], m.[Model_VerificationManual], " &
            "m.[Model_ExampleManual], " &
            "m.[Model_FEMVerificationReference], " &
            "m.[Model_NotValidFlexPDEStudent]," &
            "m.[Model_DistributionModel], " &
            "m.[Model_Description], " &
            "m.[Model_Keywords], " &
            "m.[Model_Features], " &
            "m.[Model_Solver], " &
            "m.[Model_CreateDate], " &
            "m.[Model_Runtime], " &
            "m.[Model_SlopeRuntime], " &
            "m.[Model_AppVersion]," &
            "m.[Model_DateExecuated], " &
            "m.[Model_ModifyDate], " &
            "m.[Model_SVOnlineModelID], " &
            "m.[Model_SVUserID], " &
            "mp.[Model_ApplicationID] as 'ModelProcessID', " &
            "p.[project_sync] " &
            "FROM PM_Models m, PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                If Not DBModify(tSQL) Then Return False
            End If

            'Create Usage Table.
            If Not hasTableList.Contains("PM_Usage") Then
                ' FeatureCode is declared as 8 characters, but SQLite does not enforce VARCHAR
                ' lengths, so longer values are still stored.
                tSQL = "CREATE TABLE [PM_Usage] ([FeatureCode] VARCHAR(8), [Key1] VARCHAR(100), [Value1] VARCHAR(100), [Key2] VARCHAR(100), [Value2] VARCHAR(100), [LogTime] DATETIME);"
                If Not DBModify(tSQL) Then Return False
            End If

            ' The patch result does not change this method's return value. Only AddTableTriggers
            ' decides it, so a partly patched file still reports True when the trigger step
            ' succeeds.
            Call PatchExistingDatabase()
            ' Triggers come last so that the tables they watch, and PM_LastUpdatedTable which they
            ' write to, already exist.
            Return AddTableTriggers()

        Catch ex As Exception
            ' Any exception, including a Nothing result from DBSelect above, closes the
            ' connection; the next query reopens it.
            Close()
            Return False
        End Try
    End Function

#Region "TABLE STRUCTURE"
    ''' <summary>
    ''' Runs a fixed chain of upgrade steps, each gated on PatchDBSuccess from the steps before it.
    ''' A step looks for a column name in the table's CREATE text in sqlite_master; when the column
    ''' is missing, the step adds it and usually rebuilds PM_View_ModelList. A file that already has
    ''' everything runs only the checks. Exceptions close the connection and return False.
    ''' </summary>
    Public Function PatchExistingDatabase() As Boolean
        Try
            ' Starts False, and only the first step can set it True. If the first check query
            ' fails, every later step is skipped and the method returns False.
            Dim PatchDBSuccess As Boolean = False
            ' Set when a step rebuilt the view; only then is the Cloud.ini file deleted at the
            ' end. The ProjectID steps and the table rebuilds do not set it.
            Dim IsDatabaseChanged As Boolean = False
            ' sqlite_master.sql holds the table's CREATE text, and SQLite appends each ALTER TABLE
            ' ADD column to that text, so a LIKE match on the column name shows whether the column
            ' exists. LIKE ignores ASCII case, treats _ as any single character and matches
            ' substrings.
            Dim tSQL As String = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_Solver%');"
            Dim tDataTable As DataTable = DBSelectWithDataTable(tSQL)

            ' count(*) with no GROUP BY always returns one row, so the Rows check only guards
            ' against a Nothing result.
            If tDataTable IsNot Nothing Then
                If tDataTable.Rows.Count > 0 Then
                    If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                        'Add the model_solver value
                        tSQL = "ALTER TABLE PM_Models ADD Model_Solver INTEGER DEFAULT 0 NOT NULL;"
                        ' The view is rebuilt only when the ALTER succeeded; otherwise it keeps
                        ' its old column list.
                        If DBModify(tSQL) Then
                            ' Each rebuild drops the view and recreates it with the full column
                            ' list known at that step, so every later step repeats all earlier
                            ' columns plus its own. To add a column, copy the newest CREATE VIEW
                            ' in this chain and extend it. DROP VIEW has no IF EXISTS here, so the
                            ' view must already exist.
                            tSQL = "DROP VIEW [PM_View_ModelList]; " &
            "CREATE VIEW [PM_View_ModelList] AS " &
            "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
            "p.[Project_Folder],p.[Project_Description], m.[Model_ID], " &
            "m.[Model_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
            "m.[Model_Origin], m.[Model_System], " &
            "m.[Model_isTransient],m.[Model_FilePathAndName], " &
            "m.[Model_ForVerification]," &
            "m.[Model_NumVerResults_Flux], " &
            "m.[Model_NumVerResults_Well], " &
            "m.[Model_NumVerResults_Tunnel], " &
            "m.[Model_NumVerResults_PointHistory], " &
            "m.[Model_NumVerResults_Range], " &
            "m.[Model_NumVerResults_PointHistory_Primary], " &
            "m.[Model_NumVerResults_Range_Primary], " &
            "m.[Model_NumVerResults_PZHistory], " &
            "m.[Model_NumVerResults_ClimateHistory], " &
            "m.[Model_NumVerResults_Review], " &
            "m.[Model_MaterialPropertyVerificationApplicable], " &
            "m.[Model_TutorialManual], m.[Model_VerificationManual], " &
            "m.[Model_ExampleManual], " &
            "m.[Model_NotValidFlexPDEStudent]," &
            "m.[Model_DistributionModel], " &
            "m.[Model_Description], " &
            "m.[Model_Keywords], " &
            "m.[Model_Features], " &
            "m.[Model_Solver], " &
            "m.[Model_CreateDate], " &
            "m.[Model_Runtime], " &
            "m.[Model_SlopeRuntime], " &
            "m.[Model_AppVersion]," &
            "m.[Model_DateExecuated], " &
            "m.[Model_ModifyDate], " &
            "m.[Model_SVOnlineModelID], " &
            "m.[Model_SVUserID], " &
            "mp.[Model_ApplicationID] as 'ModelProcessID', " &
            "p.[project_sync] " &
            "FROM PM_Models m, PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                            PatchDBSuccess = DBModify(tSQL)
                            IsDatabaseChanged = True
                        End If
                    Else
                        ' The column is already present, so this step counts as done and the chain
                        ' continues.
                        PatchDBSuccess = True
                    End If
                End If
            End If

            If PatchDBSuccess Then
                ' This check reads PM_Projects, not PM_Models, and the rebuilt view adds
                ' p.Project_NeedScan.
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Projects' AND sql like('%Project_NeedScan%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            'Add the project_needscan value
                            tSQL = "ALTER TABLE PM_Projects ADD Project_NeedScan TEXT;"
                            If DBModify(tSQL) Then
                                tSQL = "DROP VIEW [PM_View_ModelList]; " &
            "CREATE VIEW [PM_View_ModelList] AS " &
            "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
            "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], m.[Model_ID], " &
            "m.[Model_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
            "m.[Model_Origin], m.[Model_System], " &
            "m.[Model_isTransient],m.[Model_FilePathAndName], " &
            "m.[Model_ForVerification]," &
            "m.[Model_NumVerResults_Flux], " &
            "m.[Model_NumVerResults_Well], " &
            "m.[Model_NumVerResults_Tunnel], " &
            "m.[Model_NumVerResults_PointHistory], " &
            "m.[Model_NumVerResults_Range], " &
            "m.[Model_NumVerResults_PointHistory_Primary], " &
            "m.[Model_NumVerResults_Range_Primary], " &
            "m.[Model_NumVerResults_PZHistory], " &
            "m.[Model_NumVerResults_ClimateHistory], " &
            "m.[Model_NumVerResults_Review], " &
            "m.[Model_MaterialPropertyVerificationApplicable], " &
            " m.[Model_TutorialManual], m.[Model_VerificationManual], " &
            "m.[Model_ExampleManual], " &
            "m.[Model_NotValidFlexPDEStudent]," &
            "m.[Model_DistributionModel], " &
            "m.[Model_Description], " &
            "m.[Model_Keywords], " &
            "m.[Model_Features], " &
            "m.[Model_Solver], " &
            "m.[Model_CreateDate], " &
            "m.[Model_Runtime], " &
            "m.[Model_SlopeRuntime], " &
            "m.[Model_AppVersion]," &
            "m.[Model_DateExecuated], " &
            "m.[Model_ModifyDate], " &
            "m.[Model_SVOnlineModelID], " &
            "m.[Model_SVUserID], " &
            "mp.[Model_ApplicationID] as 'ModelProcessID', " &
            "p.[project_sync] " &
            "FROM PM_Models m, PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                                PatchDBSuccess = DBModify(tSQL)
                                IsDatabaseChanged = True
                            End If
                        Else
                            PatchDBSuccess = True
                        End If
                    End If
                End If
            End If

            'DVS-213
            If PatchDBSuccess Then
                ' Once this column is added, the view lists Model_NumVerificationGraphs right
                ' after Model_ForVerification.
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_NumVerificationGraphs%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            ' SQLite rejects ALTER TABLE ADD of a NOT NULL column unless it has a
                            ' non-NULL default, so DEFAULT 0 is needed; existing rows get 0.
                            tSQL = "ALTER TABLE PM_Models ADD Model_NumVerificationGraphs INTEGER DEFAULT 0 NOT NULL;"
                            If DBModify(tSQL) Then
                                tSQL = "DROP VIEW [PM_View_ModelList]; " &
            "CREATE VIEW [PM_View_ModelList] AS " &
            "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
            "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], m.[Model_ID], m.[Model_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
            "m.[Model_Origin], m.[Model_System], " &
            "m.[Model_isTransient],m.[Model_FilePathAndName], " &
            "m.[Model_ForVerification], m.[Model_NumVerificationGraphs]," &
            "m.[Model_NumVerResults_Flux], " &
            "m.[Model_NumVerResults_Well], " &
            "m.[Model_NumVerResults_Tunnel], " &
            "m.[Model_NumVerResults_PointHistory], " &
            "m.[Model_NumVerResults_Range], " &
            "m.[Model_NumVerResults_PointHistory_Primary], " &
            "m.[Model_NumVerResults_Range_Primary], " &
            "m.[Model_NumVerResults_PZHistory], " &
            "m.[Model_NumVerResults_ClimateHistory], " &
            "m.[Model_NumVerResults_Review], " &
            "m.[Model_MaterialPropertyVerificationApplicable], " &
            "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
            "m.[Model_ExampleManual], " &
            "m.[Model_NotValidFlexPDEStudent]," &
            "m.[Model_DistributionModel], " &
            "m.[Model_Description], " &
            "m.[Model_Keywords], " &
            "m.[Model_Features], " &
            "m.[Model_Solver], " &
            "m.[Model_CreateDate], " &
            "m.[Model_Runtime], " &
            "m.[Model_SlopeRuntime], " &
            "m.[Model_AppVersion]," &
            "m.[Model_DateExecuated], " &
            "m.[Model_ModifyDate], " &
            "m.[Model_SVOnlineModelID], " &
            "m.[Model_SVUserID], " &
            "mp.[Model_ApplicationID] as 'ModelProcessID', " &
            "p.[project_sync] " &
            "FROM PM_Models m, PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                                PatchDBSuccess = DBModify(tSQL)
                                IsDatabaseChanged = True
                            End If
                        Else
                            PatchDBSuccess = True
                        End If
                    End If
                End If
            End If

            If PatchDBSuccess Then
                ' One check, on Model_NumVerResults_Flux, stands for the whole group of columns
                ' added below. When Flux exists, the others are taken as present.
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_NumVerResults_Flux%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            ' Each of these eleven ALTERs is its own DBModify transaction, so a
                            ' failure partway through leaves the earlier columns in place.
                            tSQL = "ALTER TABLE PM_Models ADD Model_NumVerResults_Flux INTEGER DEFAULT 0 NOT NULL;"
                            DBModify(tSQL)

                            tSQL = "ALTER TABLE PM_Models ADD Model_NumVerResults_Well INTEGER DEFAULT 0 NOT NULL;"
                            DBModify(tSQL)

                            tSQL = "ALTER TABLE PM_Models ADD Model_NumVerResults_Tunnel INTEGER DEFAULT 0 NOT NULL;"
                            DBModify(tSQL)

                            tSQL = "ALTER TABLE PM_Models ADD Model_NumVerResults_PointHistory INTEGER DEFAULT 0 NOT NULL;"
                            DBModify(tSQL)

                            tSQL = "ALTER TABLE PM_Models ADD Model_NumVerResults_Range INTEGER DEFAULT 0 NOT NULL;"
                            DBModify(tSQL)

                            tSQL = "ALTER TABLE PM_Models ADD Model_NumVerResults_PointHistory_Primary INTEGER DEFAULT 0 NOT NULL;"
                            DBModify(tSQL)

                            tSQL = "ALTER TABLE PM_Models ADD Model_NumVerResults_Range_Primary INTEGER DEFAULT 0 NOT NULL;"
                            DBModify(tSQL)

                            tSQL = "ALTER TABLE PM_Models ADD Model_NumVerResults_PZHistory INTEGER DEFAULT 0 NOT NULL;"
                            DBModify(tSQL)

                            tSQL = "ALTER TABLE PM_Models ADD Model_NumVerResults_ClimateHistory INTEGER DEFAULT 0 NOT NULL;"
                            DBModify(tSQL)

                            tSQL = "ALTER TABLE PM_Models ADD Model_NumVerResults_Review INTEGER DEFAULT 0 NOT NULL;"
                            DBModify(tSQL)

                            tSQL = "ALTER TABLE PM_Models ADD Model_MaterialPropertyVerificationApplicable Boolean;"
                            ' Only this last ALTER's result gates the view rebuild and the flag;
                            ' the ten ALTERs above run whether or not each one succeeds.
                            If DBModify(tSQL) Then
                                tSQL = "DROP VIEW [PM_View_ModelList]; " &
            "CREATE VIEW [PM_View_ModelList] AS " &
            "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
            "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], m.[Model_ID], m.[Model_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
            "m.[Model_Origin], m.[Model_System], " &
            "m.[Model_isTransient],m.[Model_FilePathAndName], " &
            "m.[Model_ForVerification], m.[Model_NumVerificationGraphs]," &
            "m.[Model_NumVerResults_Flux], " &
            "m.[Model_NumVerResults_Well], " &
            "m.[Model_NumVerResults_Tunnel], " &
            "m.[Model_NumVerResults_PointHistory], " &
            "m.[Model_NumVerResults_Range], " &
            "m.[Model_NumVerResults_PointHistory_Primary], " &
            "m.[Model_NumVerResults_Range_Primary], " &
            "m.[Model_NumVerResults_PZHistory], " &
            "m.[Model_NumVerResults_ClimateHistory], " &
            "m.[Model_NumVerResults_Review], " &
            "m.[Model_MaterialPropertyVerificationApplicable], " &
            "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
            "m.[Model_ExampleManual], " &
            "m.[Model_NotValidFlexPDEStudent]," &
            "m.[Model_DistributionModel], " &
            "m.[Model_Description], " &
            "m.[Model_Keywords], " &
            "m.[Model_Features], " &
            "m.[Model_Solver], " &
            "m.[Model_CreateDate], " &
            "m.[Model_Runtime], " &
            "m.[Model_SlopeRuntime], " &
            "m.[Model_AppVersion]," &
            "m.[Model_DateExecuated], " &
            "m.[Model_ModifyDate], " &
            "m.[Model_SVOnlineModelID], " &
            "m.[Model_SVUserID], " &
            "mp.[Model_ApplicationID] as 'ModelProcessID', " &
            "p.[project_sync] " &
            "FROM PM_Models m, PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                                PatchDBSuccess = DBModify(tSQL)
                                IsDatabaseChanged = True
                            End If
                        Else
                            PatchDBSuccess = True
                        End If
                    End If
                End If
            End If

            If PatchDBSuccess Then
                ' Each step from here follows the same pattern: check, ALTER, rebuild the view
                ' with one more column, then set both flags.
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_FEMVerificationReference%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            tSQL = "ALTER TABLE PM_Models ADD Model_FEMVerificationReference INTEGER DEFAULT 0 NOT NULL;"
                            If DBModify(tSQL) Then
                                tSQL = "DROP VIEW [PM_View_ModelList]; " &
            "CREATE VIEW [PM_View_ModelList] AS " &
            "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
            "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], m.[Model_ID], m.[Model_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
            "m.[Model_Origin], m.[Model_System], " &
            "m.[Model_isTransient],m.[Model_FilePathAndName], " &
            "m.[Model_ForVerification], m.[Model_NumVerificationGraphs]," &
            "m.[Model_NumVerResults_Flux], " &
            "m.[Model_NumVerResults_Well], " &
            "m.[Model_NumVerResults_Tunnel], " &
            "m.[Model_NumVerResults_PointHistory], " &
            "m.[Model_NumVerResults_Range], " &
            "m.[Model_NumVerResults_PointHistory_Primary], " &
            "m.[Model_NumVerResults_Range_Primary], " &
            "m.[Model_NumVerResults_PZHistory], " &
            "m.[Model_NumVerResults_ClimateHistory], " &
            "m.[Model_NumVerResults_Review], " &
            "m.[Model_MaterialPropertyVerificationApplicable], " &
            "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
            "m.[Model_ExampleManual], m.[Model_FEMVerificationReference], " &
            "m.[Model_NotValidFlexPDEStudent]," &
            "m.[Model_DistributionModel], " &
            "m.[Model_Description], " &
            "m.[Model_Keywords], " &
            "m.[Model_Features], " &
            "m.[Model_Solver], " &
            "m.[Model_CreateDate], " &
            "m.[Model_Runtime], " &
            "m.[Model_SlopeRuntime], " &
            "m.[Model_AppVersion]," &
            "m.[Model_DateExecuated], " &
            "m.[Model_ModifyDate], " &
            "m.[Model_SVOnlineModelID], " &
            "m.[Model_SVUserID], " &
            "mp.[Model_ApplicationID] as 'ModelProcessID', " &
            "p.[project_sync] " &
            "FROM PM_Models m, PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                                PatchDBSuccess = DBModify(tSQL)
                                IsDatabaseChanged = True
                            End If
                        Else
                            PatchDBSuccess = True
                        End If
                    End If
                End If
            End If

            If PatchDBSuccess Then
                ' Model_NumVerResults_ExternalData is placed after Model_NumVerificationGraphs in
                ' the rebuilt view.
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_NumVerResults_ExternalData%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            tSQL = "ALTER TABLE PM_Models ADD Model_NumVerResults_ExternalData INTEGER DEFAULT 0 NOT NULL;"
                            If DBModify(tSQL) Then
                                tSQL = "DROP VIEW [PM_View_ModelList]; " &
            "CREATE VIEW [PM_View_ModelList] AS " &
            "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
            "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], m.[Model_ID], m.[Model_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
            "m.[Model_Origin], m.[Model_System], " &
            "m.[Model_isTransient],m.[Model_FilePathAndName], " &
            "m.[Model_ForVerification], m.[Model_NumVerificationGraphs], m.[Model_NumVerResults_ExternalData]," &
            "m.[Model_NumVerResults_Flux], " &
            "m.[Model_NumVerResults_Well], " &
            "m.[Model_NumVerResults_Tunnel], " &
            "m.[Model_NumVerResults_PointHistory], " &
            "m.[Model_NumVerResults_Range], " &
            "m.[Model_NumVerResults_PointHistory_Primary], " &
            "m.[Model_NumVerResults_Range_Primary], " &
            "m.[Model_NumVerResults_PZHistory], " &
            "m.[Model_NumVerResults_ClimateHistory], " &
            "m.[Model_NumVerResults_Review], " &
            "m.[Model_MaterialPropertyVerificationApplicable], " &
            "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
            "m.[Model_ExampleManual], m.[Model_FEMVerificationReference], " &
            "m.[Model_NotValidFlexPDEStudent]," &
            "m.[Model_DistributionModel], " &
            "m.[Model_Description], " &
            "m.[Model_Keywords], " &
            "m.[Model_Features], " &
            "m.[Model_Solver], " &
            "m.[Model_CreateDate], " &
            "m.[Model_Runtime], " &
            "m.[Model_SlopeRuntime], " &
            "m.[Model_AppVersion]," &
            "m.[Model_DateExecuated], " &
            "m.[Model_ModifyDate], " &
            "m.[Model_SVOnlineModelID], " &
            "m.[Model_SVUserID], " &
            "mp.[Model_ApplicationID] as 'ModelProcessID', " &
            "p.[project_sync] " &
            "FROM PM_Models m, PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                                PatchDBSuccess = DBModify(tSQL)
                                IsDatabaseChanged = True
                            End If
                        Else
                            PatchDBSuccess = True
                        End If
                    End If
                End If
            End If

            If PatchDBSuccess Then
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_NumVerResults_BoundaryFlux%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            ' Two columns are added here, but the check looks for BoundaryFlux
                            ' alone and only the second ALTER gates the rebuild.
                            tSQL = "ALTER TABLE PM_Models ADD Model_NumVerResults_BoundaryFlux INTEGER DEFAULT 0 NOT NULL;"
                            DBModify(tSQL)

                            tSQL = "ALTER TABLE PM_Models ADD Model_NumVerResults_SurfaceFlux INTEGER DEFAULT 0 NOT NULL;"
                            If DBModify(tSQL) Then
                                tSQL = "DROP VIEW [PM_View_ModelList]; " &
            "CREATE VIEW [PM_View_ModelList] AS " &
            "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
            "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], m.[Model_ID], m.[Model_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
            "m.[Model_Origin], m.[Model_System], " &
            "m.[Model_isTransient],m.[Model_FilePathAndName], " &
            "m.[Model_ForVerification], m.[Model_NumVerificationGraphs], m.[Model_NumVerResults_ExternalData]," &
            "m.[Model_NumVerResults_Flux], " &
            "m.[Model_NumVerResults_BoundaryFlux], " &
            "m.[Model_NumVerResults_SurfaceFlux], " &
            "m.[Model_NumVerResults_Well], " &
            "m.[Model_NumVerResults_Tunnel], " &
            "m.[Model_NumVerResults_PointHistory], " &
            "m.[Model_NumVerResults_Range], " &
            "m.[Model_NumVerResults_PointHistory_Primary], " &
            "m.[Model_NumVerResults_Range_Primary], " &
            "m.[Model_NumVerResults_PZHistory], " &
            "m.[Model_NumVerResults_ClimateHistory], " &
            "m.[Model_NumVerResults_Review], " &
            "m.[Model_MaterialPropertyVerificationApplicable], " &
            "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
            "m.[Model_ExampleManual], m.[Model_FEMVerificationReference], " &
            "m.[Model_NotValidFlexPDEStudent]," &
            "m.[Model_DistributionModel], " &
            "m.[Model_Description], " &
            "m.[Model_Keywords], " &
            "m.[Model_Features], " &
            "m.[Model_Solver], " &
            "m.[Model_CreateDate], " &
            "m.[Model_Runtime], " &
            "m.[Model_SlopeRuntime], " &
            "m.[Model_AppVersion]," &
            "m.[Model_DateExecuated], " &
            "m.[Model_ModifyDate], " &
            "m.[Model_SVOnlineModelID], " &
            "m.[Model_SVUserID], " &
            "mp.[Model_ApplicationID] as 'ModelProcessID', " &
            "p.[project_sync] " &
            "FROM PM_Models m, PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                                PatchDBSuccess = DBModify(tSQL)
                                IsDatabaseChanged = True
                            End If
                        Else
                            PatchDBSuccess = True
                        End If
                    End If
                End If
            End If

            'Models, MinAuthorLevel
            If PatchDBSuccess Then
                ' On a new file made by CreatePMTables, this is the first step that finds its
                ' column missing, so the view created there is replaced here. The view gains
                ' m.Model_MinAuthorLevel as its last column.
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_MinAuthorLevel%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            tSQL = "ALTER TABLE PM_Models ADD Model_MinAuthorLevel VARCHAR(20) ;"
                            If DBModify(tSQL) Then
                                tSQL = "DROP VIEW [PM_View_ModelList]; " &
                                        "CREATE VIEW [PM_View_ModelList] AS " &
                                        "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
                                        "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], m.[Model_ID], m.[Model_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
                                        "m.[Model_Origin], m.[Model_System], " &
                                        "m.[Model_isTransient],m.[Model_FilePathAndName], " &
                                        "m.[Model_ForVerification], m.[Model_NumVerificationGraphs], m.[Model_NumVerResults_ExternalData]," &
                                        "m.[Model_NumVerResults_Flux], " &
                                        "m.[Model_NumVerResults_BoundaryFlux], " &
                                        "m.[Model_NumVerResults_SurfaceFlux], " &
                                        "m.[Model_NumVerResults_Well], " &
                                        "m.[Model_NumVerResults_Tunnel], " &
                                        "m.[Model_NumVerResults_PointHistory], " &
                                        "m.[Model_NumVerResults_Range], " &
                                        "m.[Model_NumVerResults_PointHistory_Primary], " &
                                        "m.[Model_NumVerResults_Range_Primary], " &
                                        "m.[Model_NumVerResults_PZHistory], " &
                                        "m.[Model_NumVerResults_ClimateHistory], " &
                                        "m.[Model_NumVerResults_Review], " &
                                        "m.[Model_MaterialPropertyVerificationApplicable], " &
                                        "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
                                        "m.[Model_ExampleManual], m.[Model_FEMVerificationReference], " &
                                        "m.[Model_NotValidFlexPDEStudent]," &
                                        "m.[Model_DistributionModel], " &
                                        "m.[Model_Description], " &
                                        "m.[Model_Keywords], " &
                                        "m.[Model_Features], " &
                                        "m.[Model_Solver], " &
                                        "m.[Model_CreateDate], " &
                                        "m.[Model_Runtime], " &
                                        "m.[Model_SlopeRuntime], " &
                                        "m.[Model_AppVersion]," &
                                        "m.[Model_DateExecuated], " &
                                        "m.[Model_ModifyDate], " &
                                        "m.[Model_SVOnlineModelID], " &
                                        "m.[Model_SVUserID], " &
                                        "mp.[Model_ApplicationID] as 'ModelProcessID', " &
                                        "p.[project_sync]," &
                                        "m.[Model_MinAuthorLevel] " &
                                        "FROM PM_Models m, PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                                PatchDBSuccess = DBModify(tSQL)
                                IsDatabaseChanged = True
                            End If
                        Else
                            PatchDBSuccess = True
                        End If
                    End If
                End If

            End If

            'Models, MinAuthorLevel, DetectSlopeVersion issue (DVS-216)
            If PatchDBSuccess Then
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_SLOPEVerificationReference%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            ' Existing rows get 6 for this column, and the NOT NULL constraint
                            ' requires that non-NULL default.
                            tSQL = "ALTER TABLE PM_Models ADD Model_SLOPEVerificationReference INTEGER DEFAULT 6 NOT NULL ;"
                            If DBModify(tSQL) Then
                                tSQL = "DROP VIEW [PM_View_ModelList]; " &
                                        "CREATE VIEW [PM_View_ModelList] AS " &
                                        "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
                                        "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], m.[Model_ID], m.[Model_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
                                        "m.[Model_Origin], m.[Model_System], " &
                                        "m.[Model_isTransient],m.[Model_FilePathAndName], " &
                                        "m.[Model_ForVerification], m.[Model_NumVerificationGraphs], m.[Model_NumVerResults_ExternalData]," &
                                        "m.[Model_NumVerResults_Flux], " &
                                        "m.[Model_NumVerResults_BoundaryFlux], " &
                                        "m.[Model_NumVerResults_SurfaceFlux], " &
                                        "m.[Model_NumVerResults_Well], " &
                                        "m.[Model_NumVerResults_Tunnel], " &
                                        "m.[Model_NumVerResults_PointHistory], " &
                                        "m.[Model_NumVerResults_Range], " &
                                        "m.[Model_NumVerResults_PointHistory_Primary], " &
                                        "m.[Model_NumVerResults_Range_Primary], " &
                                        "m.[Model_NumVerResults_PZHistory], " &
                                        "m.[Model_NumVerResults_ClimateHistory], " &
                                        "m.[Model_NumVerResults_Review], " &
                                        "m.[Model_MaterialPropertyVerificationApplicable], " &
                                        "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
                                        "m.[Model_ExampleManual], m.[Model_SLOPEVerificationReference], m.[Model_FEMVerificationReference], " &
                                        "m.[Model_NotValidFlexPDEStudent]," &
                                        "m.[Model_DistributionModel], " &
                                        "m.[Model_Description], " &
                                        "m.[Model_Keywords], " &
                                        "m.[Model_Features], " &
                                        "m.[Model_Solver], " &
                                        "m.[Model_CreateDate], " &
                                        "m.[Model_Runtime], " &
                                        "m.[Model_SlopeRuntime], " &
                                        "m.[Model_AppVersion]," &
                                        "m.[Model_DateExecuated], " &
                                        "m.[Model_ModifyDate], " &
                                        "m.[Model_SVOnlineModelID], " &
                                        "m.[Model_SVUserID], " &
                                        "mp.[Model_ApplicationID] as 'ModelProcessID', " &
                                        "p.[project_sync]," &
                                        "m.[Model_MinAuthorLevel] " &
                                        "FROM PM_Models m, PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                                PatchDBSuccess = DBModify(tSQL)
                                IsDatabaseChanged = True
                            End If
                        Else
                            PatchDBSuccess = True
                        End If
                    End If
                End If

            End If

            'Model_Project_Sequence
            If PatchDBSuccess Then
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_Project_Sequence%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            tSQL = "ALTER TABLE PM_Models ADD Model_Project_Sequence INTEGER ;"
                            If DBModify(tSQL) Then

                                ' The new column is numbered through
                                ' updateModelAllModelProjectSequences before the view is rebuilt;
                                ' if the numbering fails, the rebuild is skipped.
                                If updateModelAllModelProjectSequences() Then

                                    tSQL = "DROP VIEW [PM_View_ModelList]; " &
                                        "CREATE VIEW [PM_View_ModelList] AS " &
                                        "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
                                        "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], m.[Model_ID], m.[Model_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
                                        "m.[Model_Origin], m.[Model_System], " &
                                        "m.[Model_isTransient],m.[Model_FilePathAndName], " &
                                        "m.[Model_ForVerification], m.[Model_NumVerificationGraphs], m.[Model_NumVerResults_ExternalData]," &
                                        "m.[Model_NumVerResults_Flux], " &
                                        "m.[Model_NumVerResults_BoundaryFlux], " &
                                        "m.[Model_NumVerResults_SurfaceFlux], " &
                                        "m.[Model_NumVerResults_Well], " &
                                        "m.[Model_NumVerResults_Tunnel], " &
                                        "m.[Model_NumVerResults_PointHistory], " &
                                        "m.[Model_NumVerResults_Range], " &
                                        "m.[Model_NumVerResults_PointHistory_Primary], " &
                                        "m.[Model_NumVerResults_Range_Primary], " &
                                        "m.[Model_NumVerResults_PZHistory], " &
                                        "m.[Model_NumVerResults_ClimateHistory], " &
                                        "m.[Model_NumVerResults_Review], " &
                                        "m.[Model_MaterialPropertyVerificationApplicable], " &
                                        "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
                                        "m.[Model_ExampleManual], m.[Model_SLOPEVerificationReference], m.[Model_FEMVerificationReference], " &
                                        "m.[Model_NotValidFlexPDEStudent]," &
                                        "m.[Model_DistributionModel], " &
                                        "m.[Model_Description], " &
                                        "m.[Model_Keywords], " &
                                        "m.[Model_Features], " &
                                        "m.[Model_Solver], " &
                                        "m.[Model_CreateDate], " &
                                        "m.[Model_Runtime], " &
                                        "m.[Model_SlopeRuntime], " &
                                        "m.[Model_AppVersion], " &
                                        "m.[Model_Project_Sequence], " &
                                        "m.[Model_DateExecuated], " &
                                        "m.[Model_ModifyDate], " &
                                        "m.[Model_SVOnlineModelID], " &
                                        "m.[Model_SVUserID], " &
                                        "mp.[Model_ApplicationID] as 'ModelProcessID', " &
                                        "p.[project_sync]," &
                                        "m.[Model_MinAuthorLevel] " &
                                        "FROM PM_Models m, PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                                    PatchDBSuccess = DBModify(tSQL)
                                    IsDatabaseChanged = True
                                End If

                            End If
                        Else
                            PatchDBSuccess = True
                        End If
                    End If
                End If
            End If

            'Model_Group_GUID
            If PatchDBSuccess Then
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_Group_GUID%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            ' Model_Group_GUID is added to the table, but this step's view does
                            ' not list it. The Project_Sequence step's view adds it together with
                            ' the PM_Groups join.
                            tSQL = "ALTER TABLE PM_Models ADD Model_Group_GUID GUID ;"
                            If DBModify(tSQL) Then
                                tSQL = "DROP VIEW [PM_View_ModelList]; " &
                                    "CREATE VIEW [PM_View_ModelList] AS " &
                                    "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
                                    "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], m.[Model_ID], m.[Model_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
                                    "m.[Model_Origin], m.[Model_System], " &
                                    "m.[Model_isTransient],m.[Model_FilePathAndName], " &
                                    "m.[Model_ForVerification], m.[Model_NumVerificationGraphs], m.[Model_NumVerResults_ExternalData]," &
                                    "m.[Model_NumVerResults_Flux], " &
                                    "m.[Model_NumVerResults_BoundaryFlux], " &
                                    "m.[Model_NumVerResults_SurfaceFlux], " &
                                    "m.[Model_NumVerResults_Well], " &
                                    "m.[Model_NumVerResults_Tunnel], " &
                                    "m.[Model_NumVerResults_PointHistory], " &
                                    "m.[Model_NumVerResults_Range], " &
                                    "m.[Model_NumVerResults_PointHistory_Primary], " &
                                    "m.[Model_NumVerResults_Range_Primary], " &
                                    "m.[Model_NumVerResults_PZHistory], " &
                                    "m.[Model_NumVerResults_ClimateHistory], " &
                                    "m.[Model_NumVerResults_Review], " &
                                    "m.[Model_MaterialPropertyVerificationApplicable], " &
                                    "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
                                    "m.[Model_ExampleManual], m.[Model_SLOPEVerificationReference], m.[Model_FEMVerificationReference], " &
                                    "m.[Model_NotValidFlexPDEStudent]," &
                                    "m.[Model_DistributionModel], " &
                                    "m.[Model_Description], " &
                                    "m.[Model_Keywords], " &
                                    "m.[Model_Features], " &
                                    "m.[Model_Solver], " &
                                    "m.[Model_CreateDate], " &
                                    "m.[Model_Runtime], " &
                                    "m.[Model_SlopeRuntime], " &
                                    "m.[Model_AppVersion], " &
                                    "m.[Model_Project_Sequence], " &
                                    "m.[Model_DateExecuated], " &
                                    "m.[Model_ModifyDate], " &
                                    "m.[Model_SVOnlineModelID], " &
                                    "m.[Model_SVUserID], " &
                                    "mp.[Model_ApplicationID] as 'ModelProcessID', " &
                                    "p.[project_sync]," &
                                    "m.[Model_MinAuthorLevel] " &
                                    "FROM PM_Models m, PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                                PatchDBSuccess = DBModify(tSQL)
                                IsDatabaseChanged = True
                            End If
                        Else
                            PatchDBSuccess = True
                        End If
                    End If
                End If

            End If

            'Project_Sequence
            If PatchDBSuccess Then
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Projects' AND sql like('%Project_Sequence%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            ' Existing projects get -1, and the renumbering then replaces that
                            ' with 1, 2, 3 in Project_ID order.
                            tSQL = "ALTER TABLE PM_Projects ADD Project_Sequence INTEGER NOT NULL DEFAULT (-1) ;"
                            ' With AndAlso, updateProjectSequences runs only after the ALTER
                            ' succeeded, and the view is rebuilt only when both succeed.
                            If DBModify(tSQL) AndAlso updateProjectSequences() Then

                                ' From this step on, the view uses a LEFT JOIN to PM_Groups.
                                ' Models with no group, or with a Model_Group_GUID that matches no
                                ' group, still appear, with NULL Group_Name, Group_GUID and
                                ' Group_Order.
                                tSQL = "DROP VIEW [PM_View_ModelList]; " &
                                        "CREATE VIEW [PM_View_ModelList] AS " &
                                        "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
                                        "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], p.[Project_Sequence], m.[Model_ID], m.[Model_GUID], m.[Model_Group_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
                                        "m.[Model_Origin], m.[Model_System], " &
                                        "m.[Model_isTransient],m.[Model_FilePathAndName], " &
                                        "m.[Model_ForVerification], m.[Model_NumVerificationGraphs], m.[Model_NumVerResults_ExternalData]," &
                                        "m.[Model_NumVerResults_Flux], " &
                                        "m.[Model_NumVerResults_BoundaryFlux], " &
                                        "m.[Model_NumVerResults_SurfaceFlux], " &
                                        "m.[Model_NumVerResults_Well], " &
                                        "m.[Model_NumVerResults_Tunnel], " &
                                        "m.[Model_NumVerResults_PointHistory], " &
                                        "m.[Model_NumVerResults_Range], " &
                                        "m.[Model_NumVerResults_PointHistory_Primary], " &
                                        "m.[Model_NumVerResults_Range_Primary], " &
                                        "m.[Model_NumVerResults_PZHistory], " &
                                        "m.[Model_NumVerResults_ClimateHistory], " &
                                        "m.[Model_NumVerResults_Review], " &
                                        "m.[Model_MaterialPropertyVerificationApplicable], " &
                                        "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
                                        "m.[Model_ExampleManual], m.[Model_SLOPEVerificationReference], m.[Model_FEMVerificationReference], " &
                                        "m.[Model_NotValidFlexPDEStudent]," &
                                        "m.[Model_DistributionModel], " &
                                        "m.[Model_Description], " &
                                        "m.[Model_Keywords], " &
                                        "m.[Model_Features], " &
                                        "m.[Model_Solver], " &
                                        "m.[Model_CreateDate], " &
                                        "m.[Model_Runtime], " &
                                        "m.[Model_SlopeRuntime], " &
                                        "m.[Model_AppVersion], " &
                                        "m.[Model_Project_Sequence], " &
                                        "m.[Model_DateExecuated], " &
                                        "m.[Model_ModifyDate], " &
                                        "m.[Model_SVOnlineModelID], " &
                                        "m.[Model_SVUserID], " &
                                        "mp.[Model_ApplicationID] as 'ModelProcessID', " &
                                        "p.[project_sync]," &
                                        "m.[Model_MinAuthorLevel], " &
            "g.[Group_Name], g.[Group_GUID], g.[Group_Order] " &
"FROM PM_Models m LEFT JOIN PM_Groups g ON m.[Model_Group_GUID] = g.[Group_GUID], PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                                PatchDBSuccess = DBModify(tSQL)
                                IsDatabaseChanged = True
                            End If
                        Else
                            PatchDBSuccess = True
                        End If
                    End If
                End If
            End If


            'slopeMinFOS Value
            If PatchDBSuccess Then
                ' Because LIKE matches substrings, a table that already held Model_SlopeMinFOSType
                ' would also pass this check. These steps add the two columns in this order, so
                ' that case does not arise from them alone.
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_SlopeMinFOS%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            ' Declared VARCHAR(100) here; the rebuild step further down changes
                            ' that declaration to VARCHAR(500).
                            tSQL = "ALTER TABLE PM_Models ADD Model_SlopeMinFOS VARCHAR(100) ;"
                            If DBModify(tSQL) Then
                                tSQL = "DROP VIEW [PM_View_ModelList]; " &
                                        "CREATE VIEW [PM_View_ModelList] AS " &
                                        "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
                                        "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], p.[Project_Sequence], m.[Model_ID], m.[Model_GUID], m.[Model_Group_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
                                        "m.[Model_Origin], m.[Model_System], " &
                                        "m.[Model_isTransient],m.[Model_FilePathAndName], " &
                                        "m.[Model_ForVerification], m.[Model_NumVerificationGraphs], m.[Model_NumVerResults_ExternalData]," &
                                        "m.[Model_NumVerResults_Flux], " &
                                        "m.[Model_NumVerResults_BoundaryFlux], " &
                                        "m.[Model_NumVerResults_SurfaceFlux], " &
                                        "m.[Model_NumVerResults_Well], " &
                                        "m.[Model_NumVerResults_Tunnel], " &
                                        "m.[Model_NumVerResults_PointHistory], " &
                                        "m.[Model_NumVerResults_Range], " &
                                        "m.[Model_NumVerResults_PointHistory_Primary], " &
                                        "m.[Model_NumVerResults_Range_Primary], " &
                                        "m.[Model_NumVerResults_PZHistory], " &
                                        "m.[Model_NumVerResults_ClimateHistory], " &
                                        "m.[Model_NumVerResults_Review], " &
                                        "m.[Model_MaterialPropertyVerificationApplicable], " &
                                        "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
                                        "m.[Model_ExampleManual], m.[Model_SLOPEVerificationReference], m.[Model_FEMVerificationReference], " &
                                        "m.[Model_NotValidFlexPDEStudent]," &
                                        "m.[Model_DistributionModel], " &
                                        "m.[Model_Description], " &
                                        "m.[Model_Keywords], " &
                                        "m.[Model_Features], " &
                                        "m.[Model_Solver], " &
                                        "m.[Model_CreateDate], " &
                                        "m.[Model_Runtime], " &
                                        "m.[Model_SlopeRuntime]," &
                                        "m.[Model_SlopeMinFOS], " &
                                        "m.[Model_AppVersion], " &
                                        "m.[Model_Project_Sequence], " &
                                        "m.[Model_DateExecuated], " &
                                        "m.[Model_ModifyDate], " &
                                        "m.[Model_SVOnlineModelID], " &
                                        "m.[Model_SVUserID], " &
                                        "mp.[Model_ApplicationID] as 'ModelProcessID', " &
                                        "p.[project_sync]," &
                                        "m.[Model_MinAuthorLevel], " &
            "g.[Group_Name], g.[Group_GUID], g.[Group_Order] " &
"FROM PM_Models m LEFT JOIN PM_Groups g ON m.[Model_Group_GUID] = g.[Group_GUID], PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                                PatchDBSuccess = DBModify(tSQL)
                                IsDatabaseChanged = True
                            End If
                        Else
                            PatchDBSuccess = True
                        End If
                    End If
                End If
            End If


            If PatchDBSuccess Then
                'Model_ICReference
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_ICReference%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                ' The Nothing check and the row check are combined in one condition, with the same
                ' effect as the nested form in earlier steps.
                If tDataTable IsNot Nothing AndAlso tDataTable.Rows.Count > 0 Then
                    If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                        tSQL = "ALTER TABLE PM_Models ADD Model_ICReference TEXT ;"
                        If DBModify(tSQL) Then
                            tSQL = "DROP VIEW [PM_View_ModelList]; " &
                                    "CREATE VIEW [PM_View_ModelList] AS " &
                                    "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
                                    "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], p.[Project_Sequence], m.[Model_ID], m.[Model_GUID], m.[Model_Group_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
                                    "m.[Model_Origin], m.[Model_System], " &
                                    "m.[Model_isTransient],m.[Model_FilePathAndName], " &
                                    "m.[Model_ForVerification], m.[Model_NumVerificationGraphs], m.[Model_NumVerResults_ExternalData]," &
                                    "m.[Model_NumVerResults_Flux], " &
                                    "m.[Model_NumVerResults_BoundaryFlux], " &
                                    "m.[Model_NumVerResults_SurfaceFlux], " &
                                    "m.[Model_NumVerResults_Well], " &
                                    "m.[Model_NumVerResults_Tunnel], " &
                                    "m.[Model_NumVerResults_PointHistory], " &
                                    "m.[Model_NumVerResults_Range], " &
                                    "m.[Model_NumVerResults_PointHistory_Primary], " &
                                    "m.[Model_NumVerResults_Range_Primary], " &
                                    "m.[Model_NumVerResults_PZHistory], " &
                                    "m.[Model_NumVerResults_ClimateHistory], " &
                                    "m.[Model_NumVerResults_Review], " &
                                    "m.[Model_MaterialPropertyVerificationApplicable], " &
                                    "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
                                    "m.[Model_ExampleManual], m.[Model_SLOPEVerificationReference], m.[Model_FEMVerificationReference], " &
                                    "m.[Model_NotValidFlexPDEStudent]," &
                                    "m.[Model_DistributionModel], " &
                                    "m.[Model_Description], " &
                                    "m.[Model_Keywords], " &
                                    "m.[Model_Features], " &
                                    "m.[Model_Solver], " &
                                    "m.[Model_CreateDate], " &
                                    "m.[Model_Runtime], " &
                                    "m.[Model_SlopeRuntime]," &
                                    "m.[Model_SlopeMinFOS], " &
                                    "m.[Model_AppVersion], " &
                                    "m.[Model_Project_Sequence], " &
                                    "m.[Model_DateExecuated], " &
                                    "m.[Model_ModifyDate], " &
                                    "m.[Model_SVOnlineModelID], " &
                                    "m.[Model_SVUserID],m.[Model_ICReference], " &
                                    "mp.[Model_ApplicationID] as 'ModelProcessID', " &
                                    "p.[project_sync]," &
                                    "m.[Model_MinAuthorLevel], " &
            "g.[Group_Name], g.[Group_GUID], g.[Group_Order] " &
"FROM PM_Models m LEFT JOIN PM_Groups g ON m.[Model_Group_GUID] = g.[Group_GUID], PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                            PatchDBSuccess = DBModify(tSQL)
                            IsDatabaseChanged = True
                        End If
                    Else
                        PatchDBSuccess = True
                    End If
                End If
            End If

            'Model_UnitType
            If PatchDBSuccess Then
                ' Model_UnitType is placed after Model_System in the rebuilt view.
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_UnitType%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing AndAlso tDataTable.Rows.Count > 0 Then
                    If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                        tSQL = "ALTER TABLE PM_Models ADD Model_UnitType TEXT ;"
                        If DBModify(tSQL) Then
                            tSQL = "DROP VIEW [PM_View_ModelList]; " &
                                    "CREATE VIEW [PM_View_ModelList] AS " &
                                    "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
                                    "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], p.[Project_Sequence], m.[Model_ID], m.[Model_GUID], m.[Model_Group_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
                                    "m.[Model_Origin], m.[Model_System], m.[Model_UnitType], " &
                                    "m.[Model_isTransient],m.[Model_FilePathAndName], " &
                                    "m.[Model_ForVerification], m.[Model_NumVerificationGraphs], m.[Model_NumVerResults_ExternalData]," &
                                    "m.[Model_NumVerResults_Flux], " &
                                    "m.[Model_NumVerResults_BoundaryFlux], " &
                                    "m.[Model_NumVerResults_SurfaceFlux], " &
                                    "m.[Model_NumVerResults_Well], " &
                                    "m.[Model_NumVerResults_Tunnel], " &
                                    "m.[Model_NumVerResults_PointHistory], " &
                                    "m.[Model_NumVerResults_Range], " &
                                    "m.[Model_NumVerResults_PointHistory_Primary], " &
                                    "m.[Model_NumVerResults_Range_Primary], " &
                                    "m.[Model_NumVerResults_PZHistory], " &
                                    "m.[Model_NumVerResults_ClimateHistory], " &
                                    "m.[Model_NumVerResults_Review], " &
                                    "m.[Model_MaterialPropertyVerificationApplicable], " &
                                    "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
                                    "m.[Model_ExampleManual], m.[Model_SLOPEVerificationReference], m.[Model_FEMVerificationReference], " &
                                    "m.[Model_NotValidFlexPDEStudent]," &
                                    "m.[Model_DistributionModel], " &
                                    "m.[Model_Description], " &
                                    "m.[Model_Keywords], " &
                                    "m.[Model_Features], " &
                                    "m.[Model_Solver], " &
                                    "m.[Model_CreateDate], " &
                                    "m.[Model_Runtime], " &
                                    "m.[Model_SlopeRuntime]," &
                                    "m.[Model_SlopeMinFOS], " &
                                    "m.[Model_AppVersion], " &
                                    "m.[Model_Project_Sequence], " &
                                    "m.[Model_DateExecuated], " &
                                    "m.[Model_ModifyDate], " &
                                    "m.[Model_SVOnlineModelID], " &
                                    "m.[Model_SVUserID],m.[Model_ICReference], " &
                                    "mp.[Model_ApplicationID] as 'ModelProcessID', " &
                                    "p.[project_sync]," &
                                    "m.[Model_MinAuthorLevel], " &
            "g.[Group_Name], g.[Group_GUID], g.[Group_Order] " &
"FROM PM_Models m LEFT JOIN PM_Groups g ON m.[Model_Group_GUID] = g.[Group_GUID], PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                            PatchDBSuccess = DBModify(tSQL)
                            IsDatabaseChanged = True
                        End If
                    Else
                        PatchDBSuccess = True
                    End If
                End If
            End If


            'Model_TimeUnit
            If PatchDBSuccess Then
                ' Model_TimeUnit follows Model_UnitType in the rebuilt view.
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_TimeUnit%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing AndAlso tDataTable.Rows.Count > 0 Then
                    If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                        tSQL = "ALTER TABLE PM_Models ADD Model_TimeUnit TEXT ;"
                        If DBModify(tSQL) Then
                            tSQL = "DROP VIEW [PM_View_ModelList]; " &
                                    "CREATE VIEW [PM_View_ModelList] AS " &
                                    "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
                                    "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], p.[Project_Sequence], m.[Model_ID], m.[Model_GUID], m.[Model_Group_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
                                    "m.[Model_Origin], m.[Model_System], m.[Model_UnitType], m.[Model_TimeUnit], " &
                                    "m.[Model_isTransient],m.[Model_FilePathAndName], " &
                                    "m.[Model_ForVerification], m.[Model_NumVerificationGraphs], m.[Model_NumVerResults_ExternalData]," &
                                    "m.[Model_NumVerResults_Flux], " &
                                    "m.[Model_NumVerResults_BoundaryFlux], " &
                                    "m.[Model_NumVerResults_SurfaceFlux], " &
                                    "m.[Model_NumVerResults_Well], " &
                                    "m.[Model_NumVerResults_Tunnel], " &
                                    "m.[Model_NumVerResults_PointHistory], " &
                                    "m.[Model_NumVerResults_Range], " &
                                    "m.[Model_NumVerResults_PointHistory_Primary], " &
                                    "m.[Model_NumVerResults_Range_Primary], " &
                                    "m.[Model_NumVerResults_PZHistory], " &
                                    "m.[Model_NumVerResults_ClimateHistory], " &
                                    "m.[Model_NumVerResults_Review], " &
                                    "m.[Model_MaterialPropertyVerificationApplicable], " &
                                    "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
                                    "m.[Model_ExampleManual], m.[Model_SLOPEVerificationReference], m.[Model_FEMVerificationReference], " &
                                    "m.[Model_NotValidFlexPDEStudent]," &
                                    "m.[Model_DistributionModel], " &
                                    "m.[Model_Description], " &
                                    "m.[Model_Keywords], " &
                                    "m.[Model_Features], " &
                                    "m.[Model_Solver], " &
                                    "m.[Model_CreateDate], " &
                                    "m.[Model_Runtime], " &
                                    "m.[Model_SlopeRuntime]," &
                                    "m.[Model_SlopeMinFOS], " &
                                    "m.[Model_AppVersion], " &
                                    "m.[Model_Project_Sequence], " &
                                    "m.[Model_DateExecuated], " &
                                    "m.[Model_ModifyDate], " &
                                    "m.[Model_SVOnlineModelID], " &
                                    "m.[Model_SVUserID],m.[Model_ICReference], " &
                                    "mp.[Model_ApplicationID] as 'ModelProcessID', " &
                                    "p.[project_sync]," &
                                    "m.[Model_MinAuthorLevel], " &
            "g.[Group_Name], g.[Group_GUID], g.[Group_Order] " &
"FROM PM_Models m LEFT JOIN PM_Groups g ON m.[Model_Group_GUID] = g.[Group_GUID], PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                            PatchDBSuccess = DBModify(tSQL)
                            IsDatabaseChanged = True
                        End If
                    Else
                        PatchDBSuccess = True
                    End If
                End If
            End If

            'Model_SlopeMinFOSType
            If PatchDBSuccess Then
                ' The longer name contains Model_SlopeMinFOS, but the shorter column cannot
                ' satisfy this check, so the two columns are detected independently.
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_SlopeMinFOSType%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing AndAlso tDataTable.Rows.Count > 0 Then
                    If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                        tSQL = "ALTER TABLE PM_Models ADD Model_SlopeMinFOSType VARCHAR(20) ;"
                        If DBModify(tSQL) Then
                            tSQL = "DROP VIEW [PM_View_ModelList]; " &
                                    "CREATE VIEW [PM_View_ModelList] AS " &
                                    "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
                                    "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], p.[Project_Sequence], m.[Model_ID], m.[Model_GUID], m.[Model_Group_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
                                    "m.[Model_Origin], m.[Model_System], m.[Model_UnitType], m.[Model_TimeUnit], " &
                                    "m.[Model_isTransient],m.[Model_FilePathAndName], " &
                                    "m.[Model_ForVerification], m.[Model_NumVerificationGraphs], m.[Model_NumVerResults_ExternalData]," &
                                    "m.[Model_NumVerResults_Flux], " &
                                    "m.[Model_NumVerResults_BoundaryFlux], " &
                                    "m.[Model_NumVerResults_SurfaceFlux], " &
                                    "m.[Model_NumVerResults_Well], " &
                                    "m.[Model_NumVerResults_Tunnel], " &
                                    "m.[Model_NumVerResults_PointHistory], " &
                                    "m.[Model_NumVerResults_Range], " &
                                    "m.[Model_NumVerResults_PointHistory_Primary], " &
                                    "m.[Model_NumVerResults_Range_Primary], " &
                                    "m.[Model_NumVerResults_PZHistory], " &
                                    "m.[Model_NumVerResults_ClimateHistory], " &
                                    "m.[Model_NumVerResults_Review], " &
                                    "m.[Model_MaterialPropertyVerificationApplicable], " &
                                    "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
                                    "m.[Model_ExampleManual], m.[Model_SLOPEVerificationReference], m.[Model_FEMVerificationReference], " &
                                    "m.[Model_NotValidFlexPDEStudent]," &
                                    "m.[Model_DistributionModel], " &
                                    "m.[Model_Description], " &
                                    "m.[Model_Keywords], " &
                                    "m.[Model_Features], " &
                                    "m.[Model_Solver], " &
                                    "m.[Model_CreateDate], " &
                                    "m.[Model_Runtime], " &
                                    "m.[Model_SlopeRuntime]," &
                                    "m.[Model_SlopeMinFOS], m.[Model_SlopeMinFOSType], " &
                                    "m.[Model_AppVersion], " &
                                    "m.[Model_Project_Sequence], " &
                                    "m.[Model_DateExecuated], " &
                                    "m.[Model_ModifyDate], " &
                                    "m.[Model_SVOnlineModelID], " &
                                    "m.[Model_SVUserID],m.[Model_ICReference], " &
                                    "mp.[Model_ApplicationID] as 'ModelProcessID', " &
                                    "p.[project_sync]," &
                                    "m.[Model_MinAuthorLevel], " &
            "g.[Group_Name], g.[Group_GUID], g.[Group_Order] " &
"FROM PM_Models m LEFT JOIN PM_Groups g ON m.[Model_Group_GUID] = g.[Group_GUID], PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                            PatchDBSuccess = DBModify(tSQL)
                            IsDatabaseChanged = True
                        End If
                    Else
                        PatchDBSuccess = True
                    End If
                End If
            End If

            'Model_GSE
            If PatchDBSuccess Then
                ' In LIKE the _ matches any single character, so any name with Model, then one
                ' character, then GSE passes this check.
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_GSE%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing AndAlso tDataTable.Rows.Count > 0 Then
                    If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                        tSQL = "ALTER TABLE PM_Models ADD Model_GSE VARCHAR(40) ;"
                        If DBModify(tSQL) Then
                            tSQL = "DROP VIEW [PM_View_ModelList]; " &
                                    "CREATE VIEW [PM_View_ModelList] AS " &
                                    "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
                                    "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], p.[Project_Sequence], m.[Model_ID], m.[Model_GUID], m.[Model_Group_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
                                    "m.[Model_Origin], m.[Model_System], m.[Model_UnitType], m.[Model_TimeUnit], " &
                                    "m.[Model_isTransient],m.[Model_FilePathAndName], " &
                                    "m.[Model_ForVerification], m.[Model_NumVerificationGraphs], m.[Model_NumVerResults_ExternalData]," &
                                    "m.[Model_NumVerResults_Flux], " &
                                    "m.[Model_NumVerResults_BoundaryFlux], " &
                                    "m.[Model_NumVerResults_SurfaceFlux], " &
                                    "m.[Model_NumVerResults_Well], " &
                                    "m.[Model_NumVerResults_Tunnel], " &
                                    "m.[Model_NumVerResults_PointHistory], " &
                                    "m.[Model_NumVerResults_Range], " &
                                    "m.[Model_NumVerResults_PointHistory_Primary], " &
                                    "m.[Model_NumVerResults_Range_Primary], " &
                                    "m.[Model_NumVerResults_PZHistory], " &
                                    "m.[Model_NumVerResults_ClimateHistory], " &
                                    "m.[Model_NumVerResults_Review], " &
                                    "m.[Model_MaterialPropertyVerificationApplicable], " &
                                    "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
                                    "m.[Model_ExampleManual], m.[Model_SLOPEVerificationReference], m.[Model_FEMVerificationReference], " &
                                    "m.[Model_NotValidFlexPDEStudent]," &
                                    "m.[Model_DistributionModel], " &
                                    "m.[Model_Description], " &
                                    "m.[Model_Keywords], " &
                                    "m.[Model_Features], " &
                                    "m.[Model_Solver], " &
                                    "m.[Model_CreateDate], " &
                                    "m.[Model_Runtime], " &
                                    "m.[Model_SlopeRuntime]," &
                                    "m.[Model_SlopeMinFOS], m.[Model_SlopeMinFOSType], " &
                                    "m.[Model_AppVersion], " &
                                    "m.[Model_Project_Sequence], " &
                                    "m.[Model_DateExecuated], " &
                                    "m.[Model_ModifyDate], " &
                                    "m.[Model_SVOnlineModelID], " &
                                    "m.[Model_SVUserID],m.[Model_ICReference], m.[Model_GSE], " &
                                    "mp.[Model_ApplicationID] as 'ModelProcessID', " &
                                    "p.[project_sync]," &
                                    "m.[Model_MinAuthorLevel], " &
            "g.[Group_Name], g.[Group_GUID], g.[Group_Order] " &
"FROM PM_Models m LEFT JOIN PM_Groups g ON m.[Model_Group_GUID] = g.[Group_GUID], PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                            PatchDBSuccess = DBModify(tSQL)
                            IsDatabaseChanged = True
                        End If
                    Else
                        PatchDBSuccess = True
                    End If
                End If
            End If

            'Add model_advanced
            If PatchDBSuccess Then
                ' This is the last column added together with a view rebuild, so the view text
                ' here is the newest complete definition in the chain.
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_Advanced%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing AndAlso tDataTable.Rows.Count > 0 Then
                    If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                        tSQL = "ALTER TABLE PM_Models ADD Model_Advanced VARCHAR(40) ;"
                        If DBModify(tSQL) Then
                            tSQL = "DROP VIEW [PM_View_ModelList]; " &
                                    "CREATE VIEW [PM_View_ModelList] AS " &
                                    "SELECT p.[Project_ID],p.[Project_GUID],p.[Project_Name]," &
                                    "p.[Project_Folder],p.[Project_Description],p.[Project_NeedScan], p.[Project_Sequence], m.[Model_ID], m.[Model_GUID], m.[Model_Group_GUID], m.[Model_Title],m.[Model_ApplicationID], " &
                                    "m.[Model_Origin], m.[Model_System], m.[Model_UnitType], m.[Model_TimeUnit], " &
                                    "m.[Model_isTransient],m.[Model_FilePathAndName], " &
                                    "m.[Model_ForVerification], m.[Model_NumVerificationGraphs], m.[Model_NumVerResults_ExternalData]," &
                                    "m.[Model_NumVerResults_Flux], " &
                                    "m.[Model_NumVerResults_BoundaryFlux], " &
                                    "m.[Model_NumVerResults_SurfaceFlux], " &
                                    "m.[Model_NumVerResults_Well], " &
                                    "m.[Model_NumVerResults_Tunnel], " &
                                    "m.[Model_NumVerResults_PointHistory], " &
                                    "m.[Model_NumVerResults_Range], " &
                                    "m.[Model_NumVerResults_PointHistory_Primary], " &
                                    "m.[Model_NumVerResults_Range_Primary], " &
                                    "m.[Model_NumVerResults_PZHistory], " &
                                    "m.[Model_NumVerResults_ClimateHistory], " &
                                    "m.[Model_NumVerResults_Review], " &
                                    "m.[Model_MaterialPropertyVerificationApplicable], " &
                                    "m.[Model_TutorialManual],m.[Model_VerificationManual], " &
                                    "m.[Model_ExampleManual], m.[Model_SLOPEVerificationReference], m.[Model_FEMVerificationReference], " &
                                    "m.[Model_NotValidFlexPDEStudent]," &
                                    "m.[Model_DistributionModel], " &
                                    "m.[Model_Description], " &
                                    "m.[Model_Keywords], " &
                                    "m.[Model_Features], " &
                                    "m.[Model_Solver], " &
                                    "m.[Model_CreateDate], " &
                                    "m.[Model_Runtime], " &
                                    "m.[Model_SlopeRuntime]," &
                                    "m.[Model_SlopeMinFOS], m.[Model_SlopeMinFOSType], " &
                                    "m.[Model_AppVersion], " &
                                    "m.[Model_Project_Sequence], " &
                                    "m.[Model_DateExecuated], " &
                                    "m.[Model_ModifyDate], " &
                                    "m.[Model_SVOnlineModelID], " &
                                    "m.[Model_SVUserID],m.[Model_ICReference], m.[Model_GSE],m.[Model_Advanced], " &
                                    "mp.[Model_ApplicationID] as 'ModelProcessID', " &
                                    "p.[project_sync]," &
                                    "m.[Model_MinAuthorLevel], " &
            "g.[Group_Name], g.[Group_GUID], g.[Group_Order] " &
"FROM PM_Models m LEFT JOIN PM_Groups g ON m.[Model_Group_GUID] = g.[Group_GUID], PM_Projects p, PM_ModelProcess mp WHERE(p.[Project_GUID] = m.[Model_Project_GUID] And mp.[Model_GUID] = m.[Model_GUID]) ORDER BY p.[Project_ID] , m.[Model_ID] ;"
                            PatchDBSuccess = DBModify(tSQL)
                            IsDatabaseChanged = True
                        End If
                    Else
                        PatchDBSuccess = True
                    End If
                End If
            End If

            'Models, projectID
            If PatchDBSuccess Then
                ' Model_ProjectID goes into the table but not into the view, and this step does
                ' not set IsDatabaseChanged.
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Models' AND sql like('%Model_ProjectID%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            tSQL = "ALTER TABLE PM_Models ADD Model_ProjectID TEXT;"
                            If DBModify(tSQL) Then
                                'Add the ProjectID Value.
                                tSQL = "DROP VIEW IF EXISTS ProName; " &
                                        "CREATE TEMP VIEW ProName AS SELECT m.Model_GUID, p.Project_Name " &
                                       "FROM PM_Models m, PM_Projects p " &
                                       "WHERE m.Model_Project_GUID =  p.Project_GUID;" &
                                       "UPDATE PM_Models SET Model_ProjectID = " &
                                       "(SELECT ProName.Project_Name FROM ProName WHERE " &
                                       "PM_Models.Model_GUID = ProName.Model_GUID);" &
                                       "DROP VIEW IF EXISTS ProName;"

                                ' Example: a model whose Model_Project_GUID matches a project
                                ' named P1 gets Model_ProjectID P1, and a model with no matching
                                ' project gets NULL from the subquery. ProName is a TEMP view, so
                                ' it exists only on this connection, and it is dropped again at
                                ' the end of the batch.
                                PatchDBSuccess = DBModify(tSQL)
                            End If
                        Else
                            PatchDBSuccess = True
                        End If
                    End If
                End If
            End If

            'Groups, projectID
            If PatchDBSuccess Then
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_Groups' AND sql like('%Group_ProjectID%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            tSQL = "ALTER TABLE PM_Groups ADD Group_ProjectID TEXT;"
                            If DBModify(tSQL) Then
                                'Add the ProjectID Value.
                                tSQL = "UPDATE PM_Groups SET Group_ProjectID = " &
                                       "(SELECT PM_Projects.Project_Name FROM PM_Projects WHERE " &
                                       "PM_Groups.Group_Project_GUID = PM_Projects.Project_GUID);"
                                ' Each group gets the Project_Name of its project through
                                ' Group_Project_GUID; groups with no matching project get NULL.
                                PatchDBSuccess = DBModify(tSQL)
                            End If
                        Else
                            PatchDBSuccess = True
                        End If
                    End If
                End If
            End If

            'If modelList is imported from other versions that do not have model_project_sequence, need add value into database.
            If PatchDBSuccess Then
                ' Runs on every patch, not only right after the column was added. If no model has
                ' a sequence above 0, for example because all are NULL after an import, the models
                ' of every project are renumbered.
                tSQL = "SELECT COUNT(*) FROM PM_Models m WHERE m.model_project_sequence > 0"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            PatchDBSuccess = updateModelAllModelProjectSequences()
                        End If
                    End If
                End If
            End If

            'If ProjectList is imported from other versions that do not have project_sequence, need add value into database.
            If PatchDBSuccess Then
                ' Same rule for projects: when every Project_Sequence is 0 or below, all projects
                ' are renumbered in Project_ID order.
                tSQL = "SELECT COUNT(*) FROM PM_Projects p WHERE p.[Project_Sequence] > 0"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            PatchDBSuccess = updateProjectSequences()
                        End If
                    End If
                End If
            End If

            'This is for the record the model_slopeMinFOS is 500 value. 
            If PatchDBSuccess Then
                ' Reads the full CREATE text of PM_Models so the table can be rebuilt when
                ' Model_SlopeMinFOS is still declared with 100.
                tSQL = "SELECT sql FROM sqlite_master WHERE name = 'PM_Models';"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count = 1 Then
                        'Load the model column into a sql
                        Dim mySQl As String = tDataTable.Rows(0).Item(0).ToString
                        'Split the sql string
                        Dim tSplitLine As String() = mySQl.Split(",")
                        ' Splitting on commas gives one piece per column for most columns; the
                        ' first piece also holds the CREATE TABLE head. A matching piece is then
                        ' rewritten inside the full text.
                        For Each StrLine As String In tSplitLine
                            'Check if the line defines the column with the old size and if yes rebuild the table
                            If StrLine.Contains("Model_SlopeMinFOS") AndAlso StrLine.Contains("100") Then
                                ' Every 100 in the piece becomes 500, so Model_SlopeMinFOS
                                ' VARCHAR(100) becomes Model_SlopeMinFOS VARCHAR(500). After the
                                ' rebuild the piece no longer contains 100, so this step runs once
                                ' per file.
                                Dim tempLine As String = StrLine.Replace("100", "500")
                                ' Replace works on the whole CREATE text and changes every
                                ' occurrence of that exact piece.
                                mySQl = mySQl.Replace(StrLine, tempLine)
                                ' With legacy_alter_table on, the RENAME leaves view text that
                                ' names PM_Models unchanged, so PM_View_ModelList reads the
                                ' rebuilt table and not tmp.
                                Dim tempSQL As String = "PRAGMA legacy_alter_table=ON; ALTER TABLE PM_Models RENAME TO tmp;" & vbCrLf
                                ' Running the edited CREATE text makes a new PM_Models with the
                                ' wider column.
                                tempSQL &= mySQl & "; " & vbCrLf
                                ' SELECT * copies by position, which works because the edited
                                ' CREATE keeps the same columns in the same order.
                                tempSQL &= "INSERT INTO PM_Models SELECT * FROM tmp;" & vbCrLf
                                tempSQL &= "DROP TABLE tmp;"
                                ' The rename, create, copy and drop all run as one DBModify
                                ' transaction, so a failure rolls back to the original table.
                                PatchDBSuccess = DBModify(tempSQL)
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If

            'Add the modelObject column in the model_link table.
            If PatchDBSuccess Then
                ' ModelObjectName is added to PM_ModelLink without a view rebuild, because the
                ' view does not read PM_ModelLink.
                tSQL = "SELECT count(*) FROM sqlite_master WHERE name = 'PM_ModelLink' AND sql like('%ModelObjectName%');"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count > 0 Then
                        If CType(tDataTable.Rows(0).Item(0), Integer) = 0 Then
                            tSQL = "ALTER TABLE PM_ModelLink ADD ModelObjectName VARCHAR(300);"
                            PatchDBSuccess = DBModify(tSQL)
                        End If
                    End If
                End If
            End If

            If PatchDBSuccess Then
                ' The same rebuild technique as for PM_Models, applied to PM_Groups.
                tSQL = "SELECT sql FROM sqlite_master WHERE name = 'PM_Groups';"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing Then
                    If tDataTable.Rows.Count = 1 Then
                        'Load the group column into a sql
                        Dim mySQl As String = tDataTable.Rows(0).Item(0).ToString
                        'Split the sql string
                        Dim tSplitLine As String() = mySQl.Split(",")
                        For Each StrLine As String In tSplitLine
                            'Check if the line defines the column as NOT NULL and if yes rebuild the table
                            If StrLine.Contains("Group_Project_GUID") AndAlso StrLine.Contains("NOT NULL") Then
                                ' Example: [Group_Project_GUID] GUID NOT NULL becomes
                                ' [Group_Project_GUID] GUID, so the column accepts NULL. After the
                                ' rebuild no piece matches, and the step does nothing.
                                Dim tempLine As String = StrLine.Replace("NOT NULL", "")
                                mySQl = mySQl.Replace(StrLine, tempLine)
                                Dim tempSQL As String = "PRAGMA legacy_alter_table=ON; ALTER TABLE PM_Groups RENAME TO tmp;" & vbCrLf
                                tempSQL &= mySQl & "; " & vbCrLf
                                tempSQL &= "INSERT INTO PM_Groups SELECT * FROM tmp;" & vbCrLf
                                tempSQL &= "DROP TABLE tmp;"
                                PatchDBSuccess = DBModify(tempSQL)
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If

            'Update the recent models triggers and delete the folder triggers.
            If PatchDBSuccess Then
                ' The check matches any add_recentmodels text containing (1, such as VALUES
                ' (1,...). The replacements write VALUES (2,... and contain no (1, so on the next
                ' run the count is 0 and this step is skipped.
                tSQL = "SELECT COUNT(*) FROM sqlite_master WHERE type = 'trigger' and name = 'add_recentmodels' and sql like '%(1%';"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing AndAlso tDataTable.Rows.Count > 0 AndAlso CType(tDataTable.Rows(0).Item(0), Integer) = 1 Then
                    'Delete the trigger and create new ones.
                    tSQL = "DROP TRIGGER add_recentmodels;" & vbCrLf &
                            "DROP TRIGGER update_recentmodels;" & vbCrLf &
                            "DROP TRIGGER del_recentmodels;" & vbCrLf &
                            "CREATE TRIGGER IF NOT EXISTS add_recentmodels AFTER INSERT ON PM_RecentModels  " & vbCrLf &
                            "BEGIN  " & vbCrLf &
                            "    REPLACE INTO PM_LastUpdatedTable VALUES (2,'PM_RecentModels',datetime('now', 'localtime'));  " & vbCrLf &
                            "END;  " & vbCrLf &
                            "CREATE TRIGGER IF NOT EXISTS update_recentmodels AFTER UPDATE ON PM_RecentModels  " & vbCrLf &
                            "BEGIN  " & vbCrLf &
                            "    REPLACE INTO PM_LastUpdatedTable VALUES (2,'PM_RecentModels',datetime('now', 'localtime'));  " & vbCrLf &
                            "END;  " & vbCrLf &
                            "CREATE TRIGGER IF NOT EXISTS del_recentmodels AFTER DELETE ON PM_RecentModels  " & vbCrLf &
                            "BEGIN  " & vbCrLf &
                            "    REPLACE INTO PM_LastUpdatedTable VALUES (2,'PM_RecentModels',datetime('now', 'localtime'));  " & vbCrLf &
                            "END;  "

                    ' All three drops and creates run in one transaction. DROP TRIGGER has no IF
                    ' EXISTS here, so all three old triggers must exist for the batch to succeed.
                    PatchDBSuccess = DBModify(tSQL)

                End If
            End If

            If PatchDBSuccess Then
                ' Only add_searchfolder is counted, but the batch drops all three triggers and
                ' expects each of them to exist.
                tSQL = "SELECT COUNT(*) FROM sqlite_master WHERE type = 'trigger' and name = 'add_searchfolder';"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing AndAlso tDataTable.Rows.Count > 0 AndAlso CType(tDataTable.Rows(0).Item(0), Integer) = 1 Then
                    'Delete the triggers.
                    tSQL = "DROP TRIGGER add_searchfolder;" & vbCrLf &
                            "DROP TRIGGER update_searchfolder;" & vbCrLf &
                            "DROP TRIGGER del_searchfolder;"
                    PatchDBSuccess = DBModify(tSQL)
                End If
            End If

            ' Same as the step above, for the watching-folder triggers.
            If PatchDBSuccess Then
                tSQL = "SELECT COUNT(*) FROM sqlite_master WHERE type = 'trigger' and name = 'add_watchingfolder';"
                tDataTable = DBSelectWithDataTable(tSQL)
                If tDataTable IsNot Nothing AndAlso tDataTable.Rows.Count > 0 AndAlso CType(tDataTable.Rows(0).Item(0), Integer) = 1 Then
                    'Delete the triggers.
                    tSQL = "DROP TRIGGER add_watchingfolder;" & vbCrLf &
                            "DROP TRIGGER update_watchingfolder;" & vbCrLf &
                            "DROP TRIGGER del_watchingfolder;"
                    PatchDBSuccess = DBModify(tSQL)
                End If
            End If

            ' The file name comes from GlobalSettings.SYMENIA_Config.ProjectDatabaseName, not from
            ' DBPath, so it refers to the configured project database whichever file this instance
            ' opened. Replace changes every ".db3" in the full path, not only the extension:
            ' "Projects.db3" gives "ProjectsCloud.ini".
            If IsDatabaseChanged Then
                Dim tCloudFile = GlobalSettings.SYMENIA_Config.ProjectDatabaseName.Replace(".db3", "Cloud.ini")
                If System.IO.File.Exists(tCloudFile) Then
                    System.IO.File.Delete(tCloudFile)
                End If
            End If

            ' Returns the chain result. A True from an earlier step carries through when later
            ' checks find nothing to add.
            Return PatchDBSuccess
        Catch ex As Exception
            Me.Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs AFTER INSERT, UPDATE and DELETE triggers on PM_Favorite, PM_Groups, PM_ModelGroup,
    ''' PM_ModelLink, PM_Models and PM_RecentModels. On every change, each trigger replaces a row in
    ''' PM_LastUpdatedTable with a table name and the local time.
    ''' </summary>
    Public Function AddTableTriggers() As Boolean
        Try
            Dim tSQL As String = ""

            tSQL = "SELECT COUNT(*) FROM sqlite_master WHERE type = 'trigger';"
            Dim tDataTable As DataTable = DBSelectWithDataTable(tSQL)
            ' Any trigger in the file, whatever its name, skips the whole method, so triggers are
            ' added only to a file that has none. IsNumeric guards the CType.
            If tDataTable IsNot Nothing AndAlso tDataTable.Rows.Count > 0 AndAlso IsNumeric(tDataTable.Rows(0).Item(0)) AndAlso CType(tDataTable.Rows(0).Item(0), Integer) > 0 Then
                Return True
            End If
            ' Each batch goes through DBModify with commit wrapping. The trailing "END;  " is
            ' trimmed to "END", so the text runs as BEGIN; ... END; COMMIT;.
            tSQL = "CREATE TRIGGER IF NOT EXISTS add_favorite AFTER INSERT ON PM_Favorite  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'PM_Favorite',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  " & vbCrLf &
                    "CREATE TRIGGER IF Not EXISTS update_favorite AFTER UPDATE ON PM_Favorite  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'PM_Favorite',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  " & vbCrLf &
                    "CREATE TRIGGER IF Not EXISTS del_favorite AFTER DELETE ON PM_Favorite  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'PM_Favorite',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  "

            ' The results of these DBModify calls are not read. One failing batch does not stop
            ' the next, and the method still returns True.
            DBModify(tSQL)

            tSQL = "CREATE TRIGGER IF NOT EXISTS add_groups AFTER INSERT ON PM_Groups  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'PM_Groups',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  " & vbCrLf &
                    "CREATE TRIGGER IF Not EXISTS update_groups AFTER UPDATE ON PM_Groups  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'PM_Groups',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  " & vbCrLf &
                    "CREATE TRIGGER IF Not EXISTS del_groups AFTER DELETE ON PM_Groups  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'PM_Groups',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  "

            DBModify(tSQL)

            tSQL = "CREATE TRIGGER IF NOT EXISTS add_groupmodel AFTER INSERT ON PM_ModelGroup  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'PM_ModelGroup',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  " & vbCrLf &
                    "CREATE TRIGGER IF Not EXISTS update_groupmodel AFTER UPDATE ON PM_ModelGroup  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'PM_ModelGroup',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  " & vbCrLf &
                    "CREATE TRIGGER IF Not EXISTS del_groupmodel AFTER DELETE ON PM_ModelGroup  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'PM_ModelGroup',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  "

            DBModify(tSQL)

            tSQL = "CREATE TRIGGER IF NOT EXISTS add_modellink AFTER INSERT ON PM_ModelLink  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'PM_ModelLink',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  " & vbCrLf &
                    "CREATE TRIGGER IF Not EXISTS update_modellink AFTER UPDATE ON PM_ModelLink  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'PM_ModelLink',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  " & vbCrLf &
                    "CREATE TRIGGER IF Not EXISTS del_modellink AFTER DELETE ON PM_ModelLink  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'PM_ModelLink',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  "

            DBModify(tSQL)

            ' Inserts and updates on PM_Models stamp the name PM_Models, but a delete stamps
            ' ALLTABLES on the same ID 1 row.
            tSQL = "CREATE TRIGGER IF NOT EXISTS add_model AFTER INSERT ON PM_Models  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'PM_Models',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  " & vbCrLf &
                    "CREATE TRIGGER IF Not EXISTS update_model AFTER UPDATE ON PM_Models  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'PM_Models',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  " & vbCrLf &
                    "CREATE TRIGGER IF Not EXISTS del_model AFTER DELETE ON PM_Models  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (1,'ALLTABLES',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  "

            DBModify(tSQL)

            'PM_RecentModels
            tSQL = "CREATE TRIGGER IF NOT EXISTS add_recentmodels AFTER INSERT ON PM_RecentModels  " & vbCrLf &
                   "BEGIN  " & vbCrLf &
                   "    REPLACE INTO PM_LastUpdatedTable VALUES (2,'PM_RecentModels',datetime('now', 'localtime'));  " & vbCrLf &
                   "END;  " & vbCrLf &
                   "CREATE TRIGGER IF Not EXISTS update_recentmodels AFTER UPDATE ON PM_RecentModels  " & vbCrLf &
                   "BEGIN  " & vbCrLf &
                   "    REPLACE INTO PM_LastUpdatedTable VALUES (2,'PM_RecentModels',datetime('now', 'localtime'));  " & vbCrLf &
                   "END;  " & vbCrLf &
                   "CREATE TRIGGER IF Not EXISTS del_recentmodels AFTER DELETE ON PM_RecentModels  " & vbCrLf &
                    "BEGIN  " & vbCrLf &
                    "    REPLACE INTO PM_LastUpdatedTable VALUES (2,'PM_RecentModels',datetime('now', 'localtime'));  " & vbCrLf &
                    "END;  "

            ' The recent-model triggers use ID 2, so their stamp never overwrites the ID 1 row
            ' shared by the other tables.
            DBModify(tSQL)


        Catch ex As Exception
            Me.Close()
            Return False
        End Try
        ' Reached after all batches unless an exception occurred.
        Return True
    End Function

    ''' <summary>
    ''' Numbers the models 1, 2, 3 ... within each project in Model_ID order and writes the number
    ''' into Model_Project_Sequence, with one UPDATE per project. Returns False at the first failed
    ''' UPDATE; projects already done keep their new numbers, because each ran in its own DBModify
    ''' transaction.
    ''' </summary>
    Private Function updateModelAllModelProjectSequences() As Boolean
        Dim tSQL As String = ""
        ' Tmp is the CTE built below. The UPDATE sets each listed model's sequence to its id in
        ' Tmp and leaves models that are not in Tmp alone.
        Dim tChildSQL As String = "UPDATE PM_Models set [Model_Project_Sequence] = (SELECT id FROM Tmp Where [Model_GUID]=Tmp.px ) where [Model_GUID] IN (SELECT px FROM Tmp);"
        Dim id As Integer

        tSQL = "SELECT * FROM PM_Projects"
        Dim tData As DataTable = DBSelectWithDataTable(tSQL)
        If tData IsNot Nothing AndAlso tData.Rows.Count > 0 Then
            For Each rowData As DataRow In tData.Rows
                ' Reset for each project, so every project's models start at 1.
                id = 1
                ' The cast needs Project_GUID to come back as a Guid. There is no Try here, so a
                ' NULL or any other value throws to the caller.
                tSQL = "SELECT * FROM PM_Models WHERE Model_Project_GUID = " & Miscelllaneous.ConvertGUIDToSql(CType(rowData("Project_GUID"), Guid), False).ToString & " ORDER BY Model_ID ;"

                Dim tData2 As DataTable = DBSelectWithDataTable(tSQL)
                If tData2 IsNot Nothing AndAlso tData2.Rows.Count > 0 Then
                    ' Example: two models G1 and G2 give WITH Tmp(id,px) AS
                    ' (VALUES(1,<G1>),(2,<G2>)) followed by the UPDATE. The GUID literals come
                    ' from Miscelllaneous.ConvertGUIDToSql.
                    tSQL = "WITH Tmp(id,px) AS (VALUES"
                    For Each rowData2 As DataRow In tData2.Rows
                        tSQL &= "(" & id & "," & Miscelllaneous.ConvertGUIDToSql(CType(rowData2("Model_GUID"), Guid), False).ToString & "),"
                        id += 1
                    Next
                    ' TrimEnd removes the comma after the last VALUES row before the list is
                    ' closed.
                    tSQL = tSQL.TrimEnd(",") & ") " & tChildSQL

                    If Not DBModify(tSQL) Then
                        Return False
                    End If
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Numbers all projects 1, 2, 3 ... in Project_ID order with one UPDATE. With no projects,
    ''' nothing is written and True is returned.
    ''' </summary>
    Private Function updateProjectSequences() As Boolean
        Dim tSQL As String = ""
        Dim tChildSQL As String = "UPDATE PM_Projects set [Project_Sequence] = (SELECT id FROM Tmp Where [Project_GUID]=Tmp.px ) where [Project_GUID] IN (SELECT px FROM Tmp);"
        Dim id As Integer

        ' ORDER BY Project_ID sets the numbering, because ids are assigned in the order the rows
        ' come back.
        tSQL = "SELECT * FROM PM_Projects ORDER BY Project_ID "
        Dim tData As DataTable = DBSelectWithDataTable(tSQL)
        If tData IsNot Nothing AndAlso tData.Rows.Count > 0 Then
            id = 1
            tSQL = "WITH Tmp(id,px) AS (VALUES"
            For Each rowData As DataRow In tData.Rows
                tSQL &= "(" & id & "," & Miscelllaneous.ConvertGUIDToSql(CType(rowData("Project_GUID"), Guid), False).ToString & "),"
                id += 1
            Next
            ' One statement covers every project, so the numbering is applied all together or not
            ' at all.
            tSQL = tSQL.TrimEnd(",") & ") " & tChildSQL

            If Not DBModify(tSQL) Then
                Return False
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Makes sure a project with Project_ID MyProject exists, creating it with a new GUID and a
    ''' folder under ProjectFilePath. Returns True when the project already exists.
    ''' </summary>
    Public Function InitMyModelsProject() As Boolean
        Try
            Dim tSQL As String = "SELECT count (*) FROM pm_projects WHERE Project_ID = 'MyProject' ;"
            ' DBSelect returns text, so the count string, such as 0, is converted to Integer on
            ' assignment. A failed query returns Nothing, and the indexing then throws into the
            ' Catch.
            Dim i As Integer = DBSelect(tSQL)(0)(0)
            Dim tGUID As Guid

            If i = 0 Then
                tGUID = Guid.NewGuid()
                ' Plain concatenation, so ProjectFilePath needs its trailing separator: C:\P\
                ' gives C:\P\MyProject\.
                Dim tProjectFolder = GlobalSettings.SYMENIA_Config.ProjectFilePath & "MyProject\"
                ' The GUID is written as a blob literal. ToByteArray gives 16 bytes,
                ' BitConverter.ToString joins them as dash-separated hex pairs, and removing the
                ' dashes leaves 32 hex digits for X'...'. A new GUID cannot collide on the key, so
                ' REPLACE INTO inserts a row, and columns left out take their defaults, such as
                ' Project_Sync -1.
                tSQL = "REPLACE INTO  PM_Projects (Project_GUID, Project_ID, Project_Name, Project_Folder, Project_Description) VALUES ( X'" & System.BitConverter.ToString(tGUID.ToByteArray()).Replace("-", "") & "', 'MyProject', 'MyProject', '" & tProjectFolder.Replace("'", "''") & "', 'The Project to contain My Models' ) ;"
                Return DBModify(tSQL)
            Else
                Return True
            End If

        Catch ex As Exception
            ' Exceptions close the connection; the next query reopens it through DBConnect.
            Me.Close()
            Return False
        End Try
    End Function

#End Region
End Class
End Namespace
