' Wraps one OLE DB connection to a database file: the constructor opens it, the query methods run
' SQL over it, and Close releases it. DBSelect reopens the connection when it is closed or broken
' and flattens each row into an array of strings, while DBSelectWithDataTable fills a new
' DataTable. The exception type builds its message from a translation key with up to four
' parameters.
Imports System.Data.OleDb

Namespace SYMENIAUtilities
Public Class MDBFunction
    Public sqlConn As OleDbConnection
    Public sqlComm As OleDbCommand

    Private _dbPath As String

    ''' <summary>
    ''' Connects only when the file exists; otherwise _dbPath and sqlConn stay Nothing.
    ''' </summary>
    Sub New(ByVal dbpath As String)
        If (IO.File.Exists(dbpath)) Then
            _dbPath = dbpath
            DBConnect()
        End If
    End Sub

    Sub DBConnect()
        ' Any earlier connection is closed before it is replaced, so calling this again does not
        ' leave the old one open.
        If (Not sqlConn Is Nothing) Then
            sqlConn.Close()
        End If

        sqlConn = New OleDbConnection(GlobalSettings.DBConnectionString(_dbPath))
        sqlConn.Open()
    End Sub

    ''' <summary>
    ''' Whatever table the caller passed is replaced by a new one filled from the query; Fill opens
    ''' the connection itself if it is closed.
    ''' </summary>
    Function DBSelectWithDataTable(ByVal sql As String, ByRef sqlDataTable As DataTable) As Boolean
        Dim sqlDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(sql, sqlConn)

        sqlDataTable = New DataTable
        sqlDataAdapter.Fill(sqlDataTable)

        sqlDataAdapter.Dispose()
        Return True
    End Function

    Function DBSelect(ByVal sql As String) As List(Of String())
        Try
            Dim results As New List(Of String())
            ' Reopens a connection that was closed, for example by Close, or that is broken, so
            ' the object can be reused after Close.
            If (sqlConn.State = ConnectionState.Closed) OrElse (sqlConn.State = ConnectionState.Broken) Then
                DBConnect()
            End If

            sqlComm = New OleDbCommand(sql, sqlConn)

            Using reader As OleDbDataReader = sqlComm.ExecuteReader()

            Dim row As String()
            While reader.Read()
                ' Each row gets a new array sized to FieldCount, so every entry added to results
                ' is its own instance.
                ReDim row(reader.FieldCount - 1)

                For i As Integer = 0 To reader.FieldCount - 1
                    ' Every field becomes text, and a database null becomes an empty string.
                    row(i) = reader(i).ToString()
                Next

                results.Add(row)
            End While
            reader.Close()
            End Using

            sqlComm.Dispose()
            Return results
        Catch ex As OleDbException
            If (Not sqlComm Is Nothing) Then sqlComm.Dispose()
            Return Nothing
        Catch ex As Exception
            If (Not sqlComm Is Nothing) Then sqlComm.Dispose()
            Return Nothing
        End Try
    End Function

    Sub Close()
        If (Not sqlConn Is Nothing) Then sqlConn.Close()
    End Sub
End Class

Public Class SVCauchyBCException
    Inherits Exception

    Public Sub New()
    End Sub

    Public Sub New(ByVal msgKey As String, Optional ByVal param1 As String = Nothing, Optional ByVal param2 As String = Nothing, Optional ByVal param3 As String = Nothing, Optional ByVal param4 As String = Nothing)
        MyBase.New(GlobalSettings.Language.Translate(msgKey, param1, param2, param3, param4))
    End Sub

    Public Sub New(ByVal msgKey As String, ByVal innerException As Exception, Optional ByVal param1 As String = Nothing, Optional ByVal param2 As String = Nothing, Optional ByVal param3 As String = Nothing, Optional ByVal param4 As String = Nothing)
        MyBase.New(GlobalSettings.Language.Translate(msgKey, param1, param2, param3, param4), innerException)
    End Sub
End Class
End Namespace
