' Wraps System.Data.SQLite access in two layers: shared methods that take a folder, a file name
' and a password to create a database, change its password, add tables or read its schema, and
' instance methods that run SQL against the connection string given to the constructor. Each call
' builds its own connection and releases it before returning, so no connection or transaction is
' shared between calls. The shared methods show a message box on SQLiteException and return
' Nothing or False, or do nothing. Most instance methods pass errors to clsError.FormatErrorText,
' end the process when it returns True, and otherwise return -1 or Nothing. ExecuteNonQueryLocking
' rethrows instead, after retrying on read-only errors.
Imports Base

Public Class clsSQLite
    ''' <summary>
    ''' Read by every instance method to open a fresh connection per call.
    ''' </summary>
    Friend m_sConnectionString As String
    Public Sub New(ByRef sConnectionString As String)
        m_sConnectionString = sConnectionString
    End Sub
    Public Shared Sub CreateNewDatabaseAndTable(ByVal sDB_Path As String, ByVal dbfile As String, ByVal sPassword As String, ByVal sCommand As String)
        ' Create a new database file
        Dim sql_con As New SQLite.SQLiteConnection("Data Source=" & sDB_Path & dbfile & ";Version=3;Password=" & sPassword & ";") 'add the password to the connectionstring

        Try
            ' An existing file is left untouched and sCommand is not run, so calling this on an
            ' existing database does nothing.
            If Not System.IO.File.Exists(sDB_Path & dbfile) Then
                Dim sql_cmd As SQLite.SQLiteCommand
                sql_cmd = New SQLite.SQLiteCommand
                sql_cmd.Connection = sql_con
                sql_cmd.CommandText = sCommand

                ' Opening the connection is what creates the database file on disk.
                sql_con.Open() 'Open the connection to the database


                'Create the table.
                sql_cmd.ExecuteNonQuery()
                sql_con.Close() 'Close the connection after you are done else the next line will fail
            End If
        Catch ex As SQLite.SQLiteException
            sql_con.Close()
            ' Removes the file that Open just created, so a failed sCommand leaves no half-built
            ' database and the next call starts over. Only SQLiteException is caught; other
            ' exceptions propagate.
            System.IO.File.Delete(sDB_Path & dbfile)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "SQLiteException")
        End Try
    End Sub
    Public Shared Function ChangePassword(ByVal sDB_Path As String, ByVal dbfile As String, ByVal sOldPassword As String, ByVal sNewPassword As String) As Boolean
        Dim sql_con As SQLite.SQLiteConnection
        ' An empty old password means the database has no key yet, so the connection string must
        ' omit Password entirely or Open would fail.
        If sOldPassword = "" Then 'actually add steps
            'this is the first occurence of creating and setting a password on the database
            sql_con = New SQLite.SQLiteConnection("Data Source=" & sDB_Path & dbfile & ";Version=3;") 'no password
        Else 'any time after the first time a passwort is set
            sql_con = New SQLite.SQLiteConnection("Data Source=" & sDB_Path & dbfile & ";Version=3;Password=" & sOldPassword & ";") 'add the password to the connectionstring
        End If

        Try
            sql_con.Open() 'Open the connection to the database 
            ' Rekeys the open database; the function returns True only when both Open and the
            ' rekey succeed.
            sql_con.ChangePassword(sNewPassword)
            sql_con.Close()
            Return True
        Catch ex As SQLite.SQLiteException
            sql_con.Close()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "SQLiteException")
            Return False
        End Try
    End Function
    Public Shared Function GetSchemaTables(ByVal sDB_Path As String, ByVal dbfile As String, ByVal sPassword As String) As DataTable
        Dim sql_con As SQLite.SQLiteConnection
        If sPassword = "" Then 'actually add steps
            'this is the first occurence of creating and setting a password on the database
            sql_con = New SQLite.SQLiteConnection("Data Source=" & sDB_Path & dbfile & ";Version=3;") 'no password
        Else 'any time after the first time a passwort is set
            sql_con = New SQLite.SQLiteConnection("Data Source=" & sDB_Path & dbfile & ";Version=3;Password=" & sPassword & ";") 'add the password to the connectionstring
        End If

        Try
            sql_con.Open() 'Open the connection to the database.
            ' One row per table in the database; callers must handle Nothing, which is returned on
            ' SQLiteException.
            Dim DT As DataTable = sql_con.GetSchema("Tables")
            sql_con.Close()
            Return DT
        Catch ex As SQLite.SQLiteException
            sql_con.Close()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "SQLiteException")
            Return Nothing
        End Try
    End Function
    Public Shared Function GetSchemaColumns(ByVal sDB_Path As String, ByVal dbfile As String, ByVal sPassword As String, ByVal sTableName As String) As DataTable
        Dim sql_con As SQLite.SQLiteConnection
        If sPassword = "" Then 'actually add steps
            'this is the first occurence of creating and setting a password on the database
            sql_con = New SQLite.SQLiteConnection("Data Source=" & sDB_Path & dbfile & ";Version=3;") 'no password
        Else 'any time after the first time a passwort is set
            sql_con = New SQLite.SQLiteConnection("Data Source=" & sDB_Path & dbfile & ";Version=3;Password=" & sPassword & ";") 'add the password to the connectionstring
        End If

        Try
            sql_con.Open() 'Open the connection to the database.
            ' see https://www.sqlite.org/c3ref/table_column_metadata.html for info on how to restrict
            Dim ColumnRestriction() = New String() {Nothing, Nothing, sTableName, Nothing}
            Dim DT As DataTable = sql_con.GetSchema("Columns", ColumnRestriction)
            sql_con.Close()
            Return DT
        Catch ex As SQLite.SQLiteException
            sql_con.Close()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "SQLiteException")
            Return Nothing
        End Try
    End Function
    Public Shared Sub AddTable(ByVal sDB_Path As String, ByVal dbfile As String, ByVal sPassword As String, ByVal sCommand As String)
        Dim sql_con As New SQLite.SQLiteConnection("Data Source=" & sDB_Path & dbfile & ";Version=3;Password=" & sPassword & ";") 'add the password to the connectionstring

        Try
            Dim sql_cmd As SQLite.SQLiteCommand
            sql_cmd = New SQLite.SQLiteCommand
            sql_cmd.Connection = sql_con
            ' sCommand holds the table name plus its column list, e.g. "Files (Id INTEGER)"
            ' becomes "CREATE TABLE IF NOT EXISTS Files (Id INTEGER)", so an existing table is
            ' kept as is.
            sql_cmd.CommandText = "CREATE TABLE IF NOT EXISTS " & sCommand

            sql_con.Open() 'Open the connection to the database


            'Create the table.
            sql_cmd.ExecuteNonQuery()
            sql_con.Close() 'Close the connection after you are done else the next line will fail
        Catch ex As SQLite.SQLiteException
            sql_con.Close()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "SQLiteException")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the affected row count, or -1 on any error. The Finally block closes the connection
    ''' on both paths.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal sSQL As String) As Int32
        ' @SeeAlso: ExecuteNonQueryLocking
        Dim oConn As New SQLite.SQLiteConnection(m_sConnectionString)
        Dim iResult As Int32
        Try
            oConn.Open()
            Dim oCmd As SQLite.SQLiteCommand = oConn.CreateCommand
            oCmd.CommandText = sSQL
            iResult = oCmd.ExecuteNonQuery
            Return iResult
        Catch ex As Exception
            ' A True result ends the whole process with exit code 0 instead of returning to the
            ' caller.
            If clsError.FormatErrorText(ex, "") Then
                Call Environment.Exit(0)
            End If
            Return -1
        Finally
            oConn.Close()
        End Try
    End Function

    Public Function ExecuteScalar(ByVal sSQL As String) As Long
        Dim oConn As New SQLite.SQLiteConnection(m_sConnectionString)
        Dim lResult As Long
        Try
            oConn.Open()
            Dim oCmd As SQLite.SQLiteCommand = oConn.CreateCommand
            oCmd.CommandText = sSQL
            ' A query with no rows yields Nothing, which CLng turns into 0. A NULL value yields
            ' DBNull, whose cast throws and leads to -1. A genuine -1 result can't be told apart
            ' from a failure.
            lResult = CLng(oCmd.ExecuteScalar)
            Return lResult
        Catch ex As Exception
            If clsError.FormatErrorText(ex, "") Then
                Call Environment.Exit(0)
            End If
            Return -1
        Finally
            oConn.Close()
        End Try
    End Function
    Public Function Vacuum() As Int32
        ' see: https://www.sqlite.org/lang_vacuum.html
        Const sSQL As String = "Vacuum;"
        Dim oConn As New SQLite.SQLiteConnection(m_sConnectionString)
        Dim iResult As Int32
        Try
            oConn.Open()
            Dim oCmd As SQLite.SQLiteCommand = oConn.CreateCommand
            oCmd.CommandText = sSQL
            iResult = oCmd.ExecuteNonQuery
            Return iResult
        Catch ex As Exception
            Return -1
        Finally
            oConn.Close()
        End Try
    End Function
    Public Function GetDataTableOLD(ByVal sSQL As String) As DataTable
        Dim oConn As SQLite.SQLiteConnection

        Try
            oConn = New SQLite.SQLiteConnection(m_sConnectionString)
            Dim ds As New DataSet
            ' The adapter opens and closes the connection itself, because the connection is still
            ' closed when Fill runs.
            Dim da As New SQLite.SQLiteDataAdapter(sSQL, oConn)
            da.Fill(ds)
            da.AcceptChangesDuringFill = False
            ' Only the first result set is returned; further tables filled by a multi-statement
            ' query are dropped.
            Return ds.Tables(0)
        Catch ex As Exception
            clsError.FormatErrorText(ex, sSQL)

            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Retries the fill to ride out transient errors such as a locked database, and gives up after
    ''' five attempts.
    ''' </summary>
    Public Function GetDataTable(ByVal sSQL As String) As DataTable
        Dim oConn As SQLite.SQLiteConnection
        oConn = New SQLite.SQLiteConnection(m_sConnectionString)
        Dim ds As New DataSet
        Dim da As SQLite.SQLiteDataAdapter
        Dim iRetryCount As Integer

        iRetryCount = 5
        Try
            For i As Integer = 1 To iRetryCount
                Try
                    ' A new adapter is built on each attempt, while the same DataSet and the
                    ' closed connection are reused; Fill opens and closes the connection around
                    ' each try.
                    da = New SQLite.SQLiteDataAdapter(sSQL, oConn)
                    da.Fill(ds)
                    Return ds.Tables(0)
                Catch ex As Exception
                    ' Attempts 1 to 4 log the error and wait 1000*i ms, i.e. 1, 2, 3 and 4
                    ' seconds, about 10 seconds in all. The fifth failure goes to FormatErrorText
                    ' and returns Nothing.
                    If i < iRetryCount Then
                        clsLogToFile.WriteToErrorLog(clsLogToFile.Title.SQLite, ex.Message & vbNewLine & sSQL, "")
                        clsUtil.ResponsiveSleep(1000 * i)
                    Else
                        If clsError.FormatErrorText(ex, sSQL) Then
                            Call Environment.Exit(0)
                        End If
                        Return Nothing
                    End If
                End Try
            Next
            Return ds.Tables(0)
        Catch ex As Exception
            If clsError.FormatErrorText(ex, sSQL) Then
                Call Environment.Exit(0)
            End If
            Return Nothing
        Finally
            oConn.Close()
        End Try
    End Function

    Public Function GetDataTable(ByVal sSQL As String, ByVal ParamArray parameters As KeyValuePair(Of String, Object)()) As DataTable

        Dim ds As New DataSet
        Try
            Using dbConnection As New SQLite.SQLiteConnection(m_sConnectionString)
                Dim dbCommand As New SQLite.SQLiteCommand(sSQL, dbConnection)
                Try

                    dbCommand.CommandType = CommandType.Text

                    Dim da = New SQLite.SQLiteDataAdapter(dbCommand)

                    ' A value that is Nothing or whose ToString is empty is bound as NULL, so
                    ' ("name", "") sets @name to NULL; an empty string can't be stored through
                    ' this method.
                    For Each param As KeyValuePair(Of String, Object) In parameters
                        If param.Value Is Nothing OrElse param.Value.ToString.Length = 0 Then
                            da.SelectCommand.Parameters.AddWithValue("@" & param.Key, DBNull.Value)
                        Else
                            da.SelectCommand.Parameters.AddWithValue("@" & param.Key, param.Value)
                        End If
                    Next

                    dbConnection.Open()
                    dbCommand.CommandText = sSQL
                    da.Fill(ds)
                    Return ds.Tables(0)
                Finally
                    If dbCommand IsNot Nothing Then
                        dbCommand.Dispose()
                    End If
                End Try

            End Using
        Catch ex As Exception
            If clsError.FormatErrorText(ex, "") Then
                Call Environment.Exit(0)
            End If
            Return Nothing
        End Try

    End Function
    Public Function ExecuteNonQuery(ByVal sSQL As String, ByVal ParamArray parameters As KeyValuePair(Of String, Object)()) As Int32
        Try
            Using dbConnection As New SQLite.SQLiteConnection(m_sConnectionString)
                Dim dbCommand As New SQLite.SQLiteCommand(sSQL, dbConnection)
                Dim nonQueryResults As Integer
                Try

                    dbCommand.CommandType = CommandType.Text

                    ' The adapter is only a way to reach SelectCommand, which is dbCommand itself,
                    ' so the parameters end up on the command that is executed.
                    Dim da = New SQLite.SQLiteDataAdapter(dbCommand)

                    For Each param As KeyValuePair(Of String, Object) In parameters
                        If param.Value Is Nothing OrElse param.Value.ToString.Length = 0 Then
                            da.SelectCommand.Parameters.AddWithValue("@" & param.Key, DBNull.Value)
                        Else
                            da.SelectCommand.Parameters.AddWithValue("@" & param.Key, param.Value)
                        End If
                    Next

                    dbConnection.Open()
                    nonQueryResults = dbCommand.ExecuteNonQuery
                Finally
                    If dbCommand IsNot Nothing Then
                        dbCommand.Dispose()
                    End If
                End Try
                ' Runs after the Finally block has disposed the command, returning the affected
                ' row count; failures return -1 unless the process exits first.
                Return nonQueryResults

            End Using
        Catch ex As Exception
            If clsError.FormatErrorText(ex, "") Then
                Call Environment.Exit(0)
            End If
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' i counts retries and should be left at its default by callers.
    ''' </summary>
    Public Function ExecuteNonQueryLocking(sql As String, Optional i As Integer = 0) As Integer
        Try
            Using con As New SQLite.SQLiteConnection(m_sConnectionString)
                con.Open()
                Using cmd As IDbCommand = con.CreateCommand()
                    ' Wraps sql in one exclusive transaction on a connection in exclusive locking
                    ' mode. Because of that wrapper, sql must not start or commit its own
                    ' transaction.
                    cmd.CommandText = "PRAGMA locking_mode = EXCLUSIVE; BEGIN EXCLUSIVE;" +
                        sql + "; COMMIT;"
                    Return cmd.ExecuteNonQuery()
                End Using
            End Using

        Catch sqlex As SQLite.SQLiteException
            ' Only read-only database errors are retried. Calls with i = 0 through 49 make 50
            ' attempts with 49 waits of 100 ms; when i reaches 50 the exception is rethrown.
            If sqlex.Message.Contains("readonly database") Then
                i += 1
                If i < 50 Then
                    System.Threading.Thread.Sleep(100)
                    Return Me.ExecuteNonQueryLocking(sql, i)
                End If
            End If
            ' Other SQLite errors, and the last read-only error, go to the caller unchanged.
            Throw
        Catch
            Throw
        End Try
    End Function

End Class
