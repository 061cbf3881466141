' Keeps a local SQLite index of drawing files: one tbFiles row per file, plus block definition,
' block reference, text and layer rows that point to it by FileID. InitializeDataSets creates
' in-memory staging tables, which are exposed through the Get_dt properties. Callers fill those
' tables, and each Insert_ method writes one table's rows over its own connection, then clears the
' table for the next file. InsertFileData returns the id of the new tbFiles row, while
' FindFileInDB and UpdateFileMessage work on existing rows. DeleteEntitiesData and
' DeleteAllExistingData remove stored rows, and scalar, non-query and table reads go through the
' inherited clsSQLite helpers.
Imports System.IO
Imports System.Data.SQLite
Imports Base

Public Class clsSQLite_Local
    Inherits clsSQLite

    Private m_dtFiles As DataTable
    Private m_dtBlockDef As DataTable
    Private m_dtBlockRef As DataTable
    Private m_dtLayers As DataTable
    Private m_dtText As DataTable

    ''' <summary>
    ''' Hands the connection string to clsSQLite; the Insert_ methods open their own connections
    ''' from the inherited m_sConnectionString.
    ''' </summary>
    Public Sub New(ByRef sConnectionString As String)
        MyBase.New(sConnectionString)
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Returns Nothing until InitializeDataSets has run; callers add rows to the returned table
    ''' directly.
    ''' </summary>
    Public ReadOnly Property Get_dtBlockDef() As DataTable
        Get
            Return m_dtBlockDef
        End Get
    End Property
    Public ReadOnly Property Get_dtBlockRef() As DataTable
        Get
            Return m_dtBlockRef
        End Get
    End Property
    Public ReadOnly Property Get_dtText() As DataTable
        Get
            Return m_dtText
        End Get
    End Property
    Public ReadOnly Property Get_dtLayers() As DataTable
        Get
            Return m_dtLayers
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Fills each ByRef label with a space-padded caption followed by the row count. If a count
    ''' comes back negative, a message box is shown instead and that argument keeps its value.
    ''' Example: 42 rows in tbLayers sets sLayers to the Total Layers caption ending in 42.
    ''' </summary>
    Public Sub ReadTotals(ByRef sFiles As String, ByRef sBlockDefinitions As String, ByRef sBlockReferences As String, ByRef sTextItems As String, ByRef sLayers As String)

        Dim lGetFilesCount As Long
        Dim sTable As String

        sTable = "tbFiles"
        lGetFilesCount = GetFilesCount(sTable)
        If lGetFilesCount < 0 Then
            MsgBox("Error executing query: Files")
        Else
            sFiles = "Total Files:                             " & lGetFilesCount.ToString
        End If

        sTable = "tbBlock_Definitions"
        lGetFilesCount = GetFilesCount(sTable)
        If lGetFilesCount < 0 Then
            MsgBox("Error executing query: Block Definitions")
        Else
            sBlockDefinitions = "Total Block Definitions:          " & lGetFilesCount.ToString
        End If

        sTable = "tbBlock_References"
        lGetFilesCount = GetFilesCount(sTable)
        If lGetFilesCount < 0 Then
            MsgBox("Error executing query: Block References")
        Else
            sBlockReferences = "Total Block References:        " & lGetFilesCount.ToString
        End If

        sTable = "tbTextItems"
        lGetFilesCount = GetFilesCount(sTable)
        If lGetFilesCount < 0 Then
            MsgBox("Error executing query: Text")
        Else
            sTextItems = "Total Text Items:                    " & lGetFilesCount.ToString
        End If

        sTable = "tbLayers"
        lGetFilesCount = GetFilesCount(sTable)
        If lGetFilesCount < 0 Then
            MsgBox("Error executing query: Layers")
        Else
            sLayers = "Total Layers:                          " & lGetFilesCount.ToString
        End If

    End Sub
    ''' <summary>
    ''' Counts non-null FileID values in the named table. The name is concatenated into the SQL, so
    ''' only the fixed table names used in this class belong here. A negative result is how
    ''' ReadTotals recognises a failed query.
    ''' </summary>
    Public Function GetFilesCount(ByRef sTableName As String) As Long
        Dim sSQL As String

        sSQL = "SELECT COUNT([FileID]) FROM " & sTableName
        Return ExecuteScalar(sSQL)

    End Function
    ''' <summary>
    ''' Replaces all five staging tables with new empty ones whose columns are untyped strings,
    ''' discarding any staged rows not yet written. The Insert_ methods and the Get_dt properties
    ''' need this to have run first.
    ''' </summary>
    Public Sub InitializeDataSets()

        m_dtFiles = New DataTable
        m_dtFiles.Columns.Add("FileID")
        m_dtFiles.Columns.Add("File_Path")
        m_dtFiles.Columns.Add("File_Name")
        m_dtFiles.Columns.Add("Message")
        m_dtFiles.Columns.Add("Updt_Time")
        m_dtFiles.Columns.Add("Updt_Pers")

        m_dtBlockDef = New DataTable
        m_dtBlockDef.Columns.Add("FileID")
        m_dtBlockDef.Columns.Add("Name")
        m_dtBlockDef.Columns.Add("ID")

        m_dtBlockRef = New DataTable
        m_dtBlockRef.Columns.Add("FileID")
        m_dtBlockRef.Columns.Add("EffectiveName")
        m_dtBlockRef.Columns.Add("ID")

        m_dtLayers = New DataTable
        m_dtLayers.Columns.Add("FileID")
        m_dtLayers.Columns.Add("Name")
        m_dtLayers.Columns.Add("ID")

        m_dtText = New DataTable
        m_dtText.Columns.Add("FileID")
        m_dtText.Columns.Add("TextInModelSpace")
        m_dtText.Columns.Add("TextInPaperSpace")
        m_dtText.Columns.Add("TextInBlocks")
        m_dtText.Columns.Add("ID")

    End Sub
    ''' <summary>
    ''' Empties the five index tables one after another with no transaction, ignoring the counts
    ''' returned.
    ''' </summary>
    Public Sub DeleteAllExistingData()
        Dim sTable As String

        sTable = "tbFiles"
        DeleteAllTableRows(sTable)

        sTable = "tbBlock_Definitions"
        DeleteAllTableRows(sTable)

        sTable = "tbBlock_References"
        DeleteAllTableRows(sTable)

        sTable = "tbTextItems"
        DeleteAllTableRows(sTable)

        sTable = "tbLayers"
        DeleteAllTableRows(sTable)

    End Sub
    Public Function DeleteAllTableRows(ByRef sTableName As String) As Long
        Dim sSQL As String

        sSQL = "DELETE FROM " & sTableName & " ;"
        Return ExecuteNonQuery(sSQL)

    End Function
    ''' <summary>
    ''' Matches directory and name exactly; doubling single quotes keeps a name containing an
    ''' apostrophe inside its SQL literal. An empty table means the file is not indexed yet.
    ''' </summary>
    Public Function FindFileInDB(sDirectoryName As String, sFileName As String) As DataTable
        Dim sSQL As String

        sSQL = "SELECT * FROM tbFiles WHERE File_Path = '" & sDirectoryName.Replace("'", "''") & "' AND File_Name = '" & sFileName.Replace("'", "''") & "' ;"
        Return GetDataTable(sSQL)

    End Function
    ''' <summary>
    ''' Refreshes Message, LastWriteTime and Updt_Time for one FileID, and returns 1 only when
    ''' exactly one row changed. Example: an unknown FileID updates 0 rows, which is thrown, caught
    ''' and returned as 0. When clsError.FormatErrorText returns True the process ends instead.
    ''' </summary>
    Public Function UpdateFileMessage(clsInfo As System.IO.FileInfo, iFileID As Integer, sMessage As String) As Integer
        Dim sSQL As String

        Try

            ' LastWriteTime is stored as ToString text in the current culture's format, so
            ' anything comparing against it must produce the same format.
            sSQL = " UPDATE " & _
                   " tbFiles " & _
                   " SET " & _
                   " Message = '" & Replace(sMessage, "'", "''") & "', " & _
                   " LastWriteTime = '" & clsInfo.LastWriteTime.ToString & "', " & _
                   " Updt_Time = '" & clsUtil.Date_yyyy_MM_dd_HH_m_ss(Now) & "' " & _
                   " WHERE " & _
                   " FileID = " & iFileID.ToString

            If ExecuteNonQuery(sSQL) <> 1 Then
                Throw New SystemException("ExecuteNonQuery(sSQL) <> 1: " & sSQL)
            End If

            Return 1

        Catch ex As Exception
            If clsError.FormatErrorText(ex, "") = True Then
                End
            End If
            Return 0

        Finally

        End Try

    End Function
    ''' <summary>
    ''' Removes the entity rows stored for one file across the four entity tables and leaves its
    ''' tbFiles row in place; results are not checked and True is always returned.
    ''' </summary>
    Public Function DeleteEntitiesData(iFileID As Integer) As Boolean
        Dim sSQL As String

        sSQL = "DELETE FROM tbBlock_Definitions WHERE FileID = " & iFileID & " ;"
        ExecuteNonQuery(sSQL)
        sSQL = "DELETE FROM tbBlock_Definitions WHERE FileID = " & iFileID & " ;"
        ExecuteNonQuery(sSQL)
        sSQL = "DELETE FROM tbBlock_References WHERE FileID = " & iFileID & " ;"
        ExecuteNonQuery(sSQL)
        sSQL = "DELETE FROM tbTextItems WHERE FileID = " & iFileID & " ;"
        ExecuteNonQuery(sSQL)
        sSQL = "DELETE FROM tbLayers WHERE FileID = " & iFileID & " ;"
        ExecuteNonQuery(sSQL)

        Return True

    End Function
    ''' <summary>
    ''' Adds a tbFiles row with Updt_Pers 0 and returns that row's SQLite rowid. A caught error
    ''' returns 0, so callers can treat 0 as failure.
    ''' </summary>
    Public Function InsertFileData(clsInfo As System.IO.FileInfo, sDirectoryName As String, sReadEntitiesResult As String) As Integer
        Dim sSQL As String

        Try

            sSQL = " INSERT INTO " & _
                   " tbFiles " & _
                   " ( " & _
                   " File_Path, " & _
                   " File_Name, " & _
                   " Message, " & _
                   " LastWriteTime, " & _
                   " Updt_Time, " & _
                   " Updt_Pers " & _
                   " ) " & _
                   " VALUES ( " & _
                   " '" & sDirectoryName.Replace("'", "\'") & "', " & _
                   " '" & clsInfo.Name.Replace("'", "\'") & "', " & _
                   " '" & sReadEntitiesResult.Replace("'", "\'") & "', " & _
                   " '" & clsInfo.LastWriteTime.ToString & "', " & _
                   " '" & clsUtil.Date_yyyy_MM_dd_HH_m_ss(Now) & "', " & _
                   " 0 " & _
                   " ) "

            ' Single quotes are doubled, the SQLite way of escaping them inside string literals.
            sSQL = " INSERT INTO " & _
                   " tbFiles " & _
                   " ( " & _
                   " File_Path, " & _
                   " File_Name, " & _
                   " Message, " & _
                   " LastWriteTime, " & _
                   " Updt_Time, " & _
                   " Updt_Pers " & _
                   " ) " & _
                   " VALUES ( " & _
                   " '" & sDirectoryName.Replace("'", "''") & "', " & _
                   " '" & clsInfo.Name.Replace("'", "''") & "', " & _
                   " '" & sReadEntitiesResult.Replace("'", "''") & "', " & _
                   " '" & clsInfo.LastWriteTime.ToString & "', " & _
                   " '" & clsUtil.Date_yyyy_MM_dd_HH_m_ss(Now) & "', " & _
                   " 0 " & _
                   " ) "

            sSQL = sSQL & "; SELECT Last_Insert_Rowid();"

            ' Last_Insert_Rowid() reports the rowid last inserted on the same connection, which is
            ' why it runs in the same command as the INSERT. The first column of the first row
            ' becomes the Integer result.
            Return GetDataTable(sSQL & "; SELECT Last_Insert_Rowid();").Rows(0).Item(0)

        Catch ex As Exception
            If clsError.FormatErrorText(ex, "") = True Then
                End
            End If
            Return 0

        Finally

        End Try

    End Function
    ''' <summary>
    ''' Writes each staged row as its own INSERT on a private connection, reusing one command, and
    ''' takes the FileID from each row. It then clears dt so the table can be refilled for the next
    ''' file. Returns the affected count of the last insert, which is 1, or 0 when dt has no rows.
    ''' </summary>
    Public Function Insert_BlockDef(ByRef dt As DataTable, iFileID As Integer) As Integer
        Dim sSQL As String
        Dim lReturn As Integer

        Try

            Using SQ As New SQLiteConnection(m_sConnectionString)
                Try
                    SQ.Open()

                    Dim SQ_CMD As SQLiteCommand = SQ.CreateCommand

                    For Each row As DataRow In dt.Rows

                        sSQL = " INSERT INTO " & _
                               " tbBlock_Definitions " & _
                               " ( " & _
                               " FileID, " & _
                               " Name, " & _
                               " Updt_Time " & _
                               " ) " & _
                               " VALUES ( " & _
                               " " & row("FileID").ToString & ", " & _
                               " '" & row("Name").ToString.Replace("'", "''") & "', " & _
                               " '" & clsUtil.Date_yyyy_MM_dd_HH_m_ss(Now) & "' " & _
                               " ) "

                        SQ_CMD.CommandText = sSQL
                        lReturn = SQ_CMD.ExecuteNonQuery

                    Next

                    ' Clearing happens only after every row is written; if an insert fails, rows
                    ' already inserted stay in the database and dt keeps all of its rows.
                    dt.Clear()

                Catch ex As Exception
                    If clsError.FormatErrorText(ex, "") = True Then
                        Environment.Exit(0)
                    Else
                        Return -1
                    End If
                Finally
                    ' Closes the connection on every path, including the early Return -1.
                    SQ.Close()

                End Try
            End Using
            Return lReturn

        Catch ex As Exception
            If clsError.FormatErrorText(ex, "") = True Then
                End
            End If
            Return 0

        End Try

    End Function
    ''' <summary>
    ''' Same flow as Insert_BlockDef, writing EffectiveName into tbBlock_References.
    ''' </summary>
    Public Function Insert_BlockRef(ByRef dt As DataTable, iFileID As Integer) As Integer
        Dim sSQL As String
        Dim lReturn As Integer

        Try

            Using SQ As New SQLiteConnection(m_sConnectionString)
                Try
                    SQ.Open()

                    Dim SQ_CMD As SQLiteCommand = SQ.CreateCommand

                    For Each row As DataRow In dt.Rows

                        sSQL = " INSERT INTO " & _
                               " tbBlock_References " & _
                               " ( " & _
                               " FileID, " & _
                               " EffectiveName, " & _
                               " Updt_Time " & _
                               " ) " & _
                               " VALUES ( " & _
                               " " & row("FileID").ToString & ", " & _
                               " '" & row("EffectiveName").ToString.Replace("'", "''") & "', " & _
                               " '" & clsUtil.Date_yyyy_MM_dd_HH_m_ss(Now) & "' " & _
                               " ) "

                        SQ_CMD.CommandText = sSQL
                        lReturn = SQ_CMD.ExecuteNonQuery

                    Next

                    ' Cleared only after all rows are written, as in Insert_BlockDef.
                    dt.Clear()

                Catch ex As Exception
                    If clsError.FormatErrorText(ex, "") = True Then
                        Environment.Exit(0)
                    Else
                        Return -1
                    End If
                Finally
                    SQ.Close()

                End Try
            End Using
            Return lReturn

        Catch ex As Exception
            If clsError.FormatErrorText(ex, "") = True Then
                End
            End If
            Return 0

        End Try

    End Function
    ''' <summary>
    ''' Same flow as Insert_BlockDef; each row's model space, paper space and block text go into
    ''' tbTextItems as three quoted columns.
    ''' </summary>
    Public Function Insert_TextItems(ByRef dt As DataTable, iFileID As Integer) As Integer
        Dim sSQL As String
        Dim lReturn As Integer

        Try

            Using SQ As New SQLiteConnection(m_sConnectionString)
                Try
                    SQ.Open()

                    Dim SQ_CMD As SQLiteCommand = SQ.CreateCommand

                    For Each row As DataRow In dt.Rows

                        sSQL = " INSERT INTO " & _
                               " tbTextItems " & _
                               " ( " & _
                               " FileID, " & _
                               " TextInModelSpace, " & _
                               " TextInPaperSpace, " & _
                               " TextInBlocks, " & _
                               " Updt_Time " & _
                               " ) " & _
                               " VALUES ( " & _
                               " " & row("FileID").ToString & ", " & _
                               " '" & row("TextInModelSpace").ToString.Replace("'", "''") & "', " & _
                               " '" & row("TextInPaperSpace").ToString.Replace("'", "''") & "', " & _
                               " '" & row("TextInBlocks").ToString.Replace("'", "''") & "', " & _
                               " '" & clsUtil.Date_yyyy_MM_dd_HH_m_ss(Now) & "' " & _
                               " ) "

                        SQ_CMD.CommandText = sSQL
                        lReturn = SQ_CMD.ExecuteNonQuery

                    Next

                    dt.Clear()

                Catch ex As Exception
                    If clsError.FormatErrorText(ex, "") = True Then
                        Environment.Exit(0)
                    Else
                        Return -1
                    End If
                Finally
                    SQ.Close()

                End Try
            End Using
            Return lReturn

        Catch ex As Exception
            If clsError.FormatErrorText(ex, "") = True Then
                End
            End If
            Return 0

        End Try

    End Function
    ''' <summary>
    ''' Same flow as Insert_BlockDef, writing each layer Name into tbLayers.
    ''' </summary>
    Public Function Insert_Layers(ByRef dt As DataTable, iFileID As Integer) As Integer
        Dim sSQL As String
        Dim lReturn As Integer

        Try

            Using SQ As New SQLiteConnection(m_sConnectionString)
                Try
                    SQ.Open()

                    Dim SQ_CMD As SQLiteCommand = SQ.CreateCommand

                    For Each row As DataRow In dt.Rows

                        sSQL = " INSERT INTO " & _
                               " tbLayers " & _
                               " ( " & _
                               " FileID, " & _
                               " Name, " & _
                               " Updt_Time " & _
                               " ) " & _
                               " VALUES ( " & _
                               " " & row("FileID").ToString & ", " & _
                               " '" & row("Name").ToString.Replace("'", "''") & "', " & _
                               " '" & clsUtil.Date_yyyy_MM_dd_HH_m_ss(Now) & "' " & _
                               " ) "

                        SQ_CMD.CommandText = sSQL
                        lReturn = SQ_CMD.ExecuteNonQuery

                    Next

                    ' Emptying dt here lets callers reuse the layers staging table for the next
                    ' file without writing the same rows twice.
                    dt.Clear()

                Catch ex As Exception
                    If clsError.FormatErrorText(ex, "") = True Then
                        Environment.Exit(0)
                    Else
                        Return -1
                    End If
                Finally
                    SQ.Close()

                End Try
            End Using
            ' Returns 1 after at least one insert and 0 for an empty dt; a handled insert failure
            ' has already returned -1.
            Return lReturn

        Catch ex As Exception
            If clsError.FormatErrorText(ex, "") = True Then
                End
            End If
            Return 0

        End Try

    End Function

End Class
