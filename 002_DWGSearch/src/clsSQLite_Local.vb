' Keeps an index of drawing-file contents in SQLite and searches it. Each scanned file has one
' tbFiles row, and its text, block definition, block reference and layer rows are tied to it by
' FileID. Loading starts with FindFileInDB or Get_FileID to locate a file. InsertFileData adds a
' new file and returns its FileID, which the per-table insert methods then stamp on every child
' row. For a file already indexed, UpdateFileMessage and DeleteEntitiesData refresh it in place.
' GetEntities builds one SELECT DISTINCT that joins only the child tables a criterion needs, and
' InitializeDataSets must run before the DataTable properties return anything.
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Data.SQLite

Imports Base.clsUtil
Imports Base.clsError

''' <summary>
''' Queries go through the inherited GetDataTable and ExecuteNonQuery. The three batch inserts
''' instead open their own SQLiteConnection from the inherited m_sConnectionString so they can run
''' each batch inside a transaction.
''' </summary>
Public Class clsSQLite_Local
    Inherits clsSQLite

    ''' <summary>
    ''' InitializeDataSets creates this table and m_dtLayers along with the three tables exposed
    ''' below. All of them stay Nothing until that call.
    ''' </summary>
    Private m_dtFiles As DataTable
    Private m_dtBlockDef As DataTable
    Private m_dtBlockRef As DataTable
    Private m_dtText As DataTable
    Private m_dtLayers As DataTable

    ''' <summary>
    ''' The base class receives the connection string, and the batch inserts later read it back
    ''' through m_sConnectionString.
    ''' </summary>
    Public Sub New(ByRef sConnectionString As String)
        MyBase.New(sConnectionString)

    End Sub

    ''' <summary>
    ''' Returns Nothing before InitializeDataSets runs. Each later call to InitializeDataSets swaps
    ''' in a new table, so a reference taken earlier still points at the old one.
    ''' </summary>
    Public ReadOnly Property dtBlockDef() As DataTable
        Get
            Return m_dtBlockDef
        End Get
    End Property

    Public ReadOnly Property dtBlockRef() As DataTable
        Get
            Return m_dtBlockRef
        End Get
    End Property

    Public ReadOnly Property dtText() As DataTable
        Get
            Return m_dtText
        End Get
    End Property

    ''' <summary>
    ''' Each non-blank criterion is a SQL LIKE pattern ('%' any run, '_' one character;
    ''' case-insensitive for ASCII in SQLite). All given criteria are combined with AND. The result
    ''' has File_Path and File_Name, one column per given criterion, and FileID last.
    ''' </summary>
    Public Function GetEntities(ByVal sTextInModelSpaceCriteria As String, ByVal sTextPaperSpaceCriteria As String, ByVal sTextInBlocksCriteria As String, ByVal sLayersCriteria As String,
                                ByVal sBlockDefinitionsCriteria As String, ByVal sBlockReferencesCriteria As String, ByVal sFilePathCriteria As String, ByVal sFileNameCriteria As String) As DataTable

        Dim sSelect As String
        ' All three text criteria filter columns of tbTextItems, so one join of that table serves
        ' any mix of them.
        Dim bIsTextInModelOrPaperSpaceCriteria As Boolean
        Dim sInnerFromClause As String

        ' When every criterion is blank or whitespace, the full file list comes from GetAllRec.
        ' It has File_Path, File_Name and FileID as the filtered result does, and Message,
        ' LastWriteTime and Updt_Pers in place of the criteria columns.
        If sTextInModelSpaceCriteria.Trim.Length = 0 AndAlso
                    sTextPaperSpaceCriteria.Trim.Length = 0 AndAlso
                    sTextInBlocksCriteria.Trim.Length = 0 AndAlso
                    sLayersCriteria.Trim.Length = 0 AndAlso
                    sBlockDefinitionsCriteria.Trim.Length = 0 AndAlso
                    sBlockReferencesCriteria.Trim.Length = 0 AndAlso
                    sFilePathCriteria.Trim.Length = 0 AndAlso
                    sFileNameCriteria.Trim.Length = 0 Then

            Return GetAllRec()
        Else
            ' Every argument must be non-Nothing, because .Trim is called on each one.
            If (sTextInModelSpaceCriteria.Trim.Length > 0 Or sTextPaperSpaceCriteria.Trim.Length > 0 Or sTextInBlocksCriteria.Trim.Length > 0) Then
                bIsTextInModelOrPaperSpaceCriteria = True
            Else
                bIsTextInModelOrPaperSpaceCriteria = False
            End If

            ' The ElseIf chain chooses the FROM clause from the eight on/off combinations of text,
            ' block definition and block reference criteria. A layers criterion only adds one more
            ' join to whichever case is chosen. For example, text plus layers with no block
            ' criteria takes the second branch here, giving tbFiles joined to tbTextItems and
            ' tbLayers.
            If (bIsTextInModelOrPaperSpaceCriteria = True And sBlockDefinitionsCriteria.Trim.Length = 0 And sBlockReferencesCriteria.Trim.Length = 0) Then
                If sLayersCriteria.Trim.Length = 0 Then
                    sInnerFromClause = " tbFiles INNER JOIN tbTextItems ON tbFiles.FileID = tbTextItems.FileID "
                Else
                    sInnerFromClause = " ((tbFiles INNER JOIN tbTextItems ON tbFiles.FileID = tbTextItems.FileID )  INNER JOIN tbLayers ON tbFiles.FileID = tbLayers.FileID ) "
                End If
            ElseIf bIsTextInModelOrPaperSpaceCriteria = False And sBlockDefinitionsCriteria.Trim.Length > 0 And sBlockReferencesCriteria.Trim.Length = 0 Then
                If sLayersCriteria.Trim.Length = 0 Then
                    sInnerFromClause = " tbFiles INNER JOIN tbBlock_Definitions ON tbFiles.FileID = tbBlock_Definitions.FileID "
                Else
                    sInnerFromClause = " (( tbFiles INNER JOIN tbBlock_Definitions ON tbFiles.FileID = tbBlock_Definitions.FileID )  INNER JOIN tbLayers ON tbFiles.FileID = tbLayers.FileID ) "
                End If
            ElseIf bIsTextInModelOrPaperSpaceCriteria = False And sBlockDefinitionsCriteria.Trim.Length = 0 And sBlockReferencesCriteria.Trim.Length > 0 Then
                If sLayersCriteria.Trim.Length = 0 Then
                    sInnerFromClause = " tbFiles INNER JOIN tbBlock_References ON tbFiles.FileID = tbBlock_References.FileID "
                Else
                    sInnerFromClause = " (( tbFiles INNER JOIN tbBlock_References ON tbFiles.FileID = tbBlock_References.FileID )  INNER JOIN tbLayers ON tbFiles.FileID = tbLayers.FileID ) "
                End If
            ElseIf bIsTextInModelOrPaperSpaceCriteria = True And sBlockDefinitionsCriteria.Trim.Length > 0 And sBlockReferencesCriteria.Trim.Length = 0 Then
                If sLayersCriteria.Trim.Length = 0 Then
                    sInnerFromClause = " (( tbFiles INNER JOIN tbTextItems ON tbFiles.FileID = tbTextItems.FileID )  INNER JOIN tbBlock_Definitions ON tbFiles.FileID = tbBlock_Definitions.FileID ) "
                Else
                    sInnerFromClause = " ((( tbFiles INNER JOIN tbTextItems ON tbFiles.FileID = tbTextItems.FileID )  INNER JOIN tbBlock_Definitions ON tbFiles.FileID = tbBlock_Definitions.FileID )  INNER JOIN tbLayers ON tbFiles.FileID = tbLayers.FileID ) "
                End If
            ElseIf bIsTextInModelOrPaperSpaceCriteria = True And sBlockDefinitionsCriteria.Trim.Length = 0 And sBlockReferencesCriteria.Trim.Length > 0 Then
                If sLayersCriteria.Trim.Length = 0 Then
                    sInnerFromClause = " (( tbFiles INNER JOIN tbTextItems ON tbFiles.FileID = tbTextItems.FileID )  INNER JOIN tbBlock_References ON tbFiles.FileID = tbBlock_References.FileID ) "
                Else
                    sInnerFromClause = " ((( tbFiles INNER JOIN tbTextItems ON tbFiles.FileID = tbTextItems.FileID )  INNER JOIN tbBlock_References ON tbFiles.FileID = tbBlock_References.FileID )  INNER JOIN tbLayers ON tbFiles.FileID = tbLayers.FileID ) "
                End If
            ElseIf bIsTextInModelOrPaperSpaceCriteria = False And sBlockDefinitionsCriteria.Trim.Length > 0 And sBlockReferencesCriteria.Trim.Length > 0 Then
                If sLayersCriteria.Trim.Length = 0 Then
                    sInnerFromClause = " (( tbFiles INNER JOIN tbBlock_Definitions ON tbFiles.FileID = tbBlock_Definitions.FileID )  INNER JOIN tbBlock_References ON tbFiles.FileID = tbBlock_References.FileID ) "
                Else
                    sInnerFromClause = " ((( tbFiles INNER JOIN tbBlock_Definitions ON tbFiles.FileID = tbBlock_Definitions.FileID )  INNER JOIN tbBlock_References ON tbFiles.FileID = tbBlock_References.FileID )  INNER JOIN tbLayers ON tbFiles.FileID = tbLayers.FileID ) "
                    sInnerFromClause = " ((( tbFiles INNER JOIN tbBlock_Definitions ON tbFiles.FileID = tbBlock_Definitions.FileID )  INNER JOIN tbBlock_References ON tbFiles.FileID = tbBlock_References.FileID )  INNER JOIN tbLayers ON tbFiles.FileID = tbLayers.FileID ) "
                End If
            ElseIf bIsTextInModelOrPaperSpaceCriteria = True And sBlockDefinitionsCriteria.Trim.Length > 0 And sBlockReferencesCriteria.Trim.Length > 0 Then
                If sLayersCriteria.Trim.Length = 0 Then
                    sInnerFromClause = " (( tbFiles INNER JOIN tbTextItems ON tbFiles.FileID = tbTextItems.FileID )  INNER JOIN tbBlock_Definitions ON tbFiles.FileID = tbBlock_Definitions.FileID )  INNER JOIN tbBlock_References ON tbFiles.FileID = tbBlock_References.FileID "
                Else
                    sInnerFromClause = " ((( tbFiles INNER JOIN tbTextItems ON tbFiles.FileID = tbTextItems.FileID )  INNER JOIN tbBlock_Definitions ON tbFiles.FileID = tbBlock_Definitions.FileID )  INNER JOIN tbBlock_References ON tbFiles.FileID = tbBlock_References.FileID )  INNER JOIN tbLayers ON tbFiles.FileID = tbLayers.FileID "
                End If
            Else
                sInnerFromClause = " tbFiles "
                If sLayersCriteria.Trim.Length = 0 Then
                    sInnerFromClause = " tbFiles "
                Else
                    sInnerFromClause = " tbFiles INNER JOIN tbLayers ON tbFiles.FileID = tbLayers.FileID "
                End If
            End If

            ' The column list and the WHERE clause use the same Trim tests as the FROM clause. A
            ' table's column is therefore selected and filtered only when that table was joined.
            ' DISTINCT collapses the repeated rows the joins multiply.
            sSelect = " SELECT DISTINCT  tbFiles.File_Path AS [File_Path], " &
                                    " tbFiles.File_Name AS [File_Name], " &
                                    IIf(sTextInModelSpaceCriteria.Trim.Length > 0, " tbTextItems.TextInModelSpace AS [Text in Model Space], ", "").ToString &
                                    IIf(sTextPaperSpaceCriteria.Trim.Length > 0, " tbTextItems.TextInPaperSpace as [Text in Paper Space], ", "").ToString &
                                    IIf(sTextInBlocksCriteria.Trim.Length > 0, " tbTextItems.TextInBlocks as [Text in Blocks], ", "").ToString &
                                    IIf(sLayersCriteria.Trim.Length > 0, " tbLayers.Name as [Layers], ", "").ToString &
                                    IIf(sBlockDefinitionsCriteria.Trim.Length > 0, " tbBlock_Definitions.Name as [Block Definitions], ", "").ToString &
                                    IIf(sBlockReferencesCriteria.Trim.Length > 0, " tbBlock_References.EffectiveName as [Block References], ", "").ToString &
                                    " tbFiles.FileID " &
                                    " FROM  " & sInnerFromClause &
                        " WHERE  1 = 1 " &
                        IIf(sTextInModelSpaceCriteria.Trim.Length > 0, " AND tbTextItems.TextInModelSpace LIKE '" & sTextInModelSpaceCriteria.Replace("'", "''") & "' ", "").ToString &
                        IIf(sTextPaperSpaceCriteria.Trim.Length > 0, " AND tbTextItems.TextInPaperSpace LIKE '" & sTextPaperSpaceCriteria.Replace("'", "''") & "' ", "").ToString &
                        IIf(sTextInBlocksCriteria.Trim.Length > 0, " AND tbTextItems.TextInBlocks LIKE '" & sTextInBlocksCriteria.Replace("'", "''") & "' ", "").ToString &
                        IIf(sLayersCriteria.Trim.Length > 0, " AND tbLayers.Name LIKE '" & sLayersCriteria.Replace("'", "''") & "' ", "").ToString &
                        IIf(sBlockDefinitionsCriteria.Trim.Length > 0, " AND tbBlock_Definitions.Name LIKE '" & sBlockDefinitionsCriteria.Replace("'", "''") & "' ", "").ToString &
                        IIf(sBlockReferencesCriteria.Trim.Length > 0, " AND tbBlock_References.EffectiveName LIKE '" & sBlockReferencesCriteria.Replace("'", "''") & "' ", "").ToString &
                        IIf(sFilePathCriteria.Trim.Length > 0, " AND tbFiles.File_Path LIKE '" & sFilePathCriteria.Replace("'", "''") & "' ", "").ToString &
                        IIf(sFileNameCriteria.Trim.Length > 0, " AND tbFiles.File_Name LIKE '" & sFileNameCriteria.Replace("'", "''") & "' ", "").ToString

            Return GetDataTable(sSelect)
        End If

    End Function


    ''' <summary>
    ''' Lists every file row with no filtering. GetEntities returns this when all criteria are
    ''' blank, so its File_Path, File_Name and FileID columns keep the same names as the search
    ''' result.
    ''' </summary>
    Public Function GetAllRec() As DataTable

        Dim sSelect As String

        sSelect = " SELECT DISTINCT  tbFiles.File_Path AS [File_Path], " &
                                " tbFiles.File_Name AS [File_Name], " &
                                " tbFiles.Message, " &
                                    " tbFiles.LastWriteTime, " &
                                    " tbFiles.Updt_Pers, " &
                                    " tbFiles.FileID " &
                                    " FROM  tbFiles "

        Return GetDataTable(sSelect)

    End Function

    ''' <summary>
    ''' sValue goes into the SQL unquoted, so it must be the text of a numeric FileID. The five
    ''' deletes run as separate statements with no transaction, so a failure partway leaves the
    ''' earlier deletes in effect. Together they remove the file row and every child row carrying
    ''' that FileID.
    ''' </summary>
    Public Sub DeleteOrphanFileEntries(ByVal sValue As String)

        Dim sSQL As String

        sSQL = "DELETE FROM tbTextItems WHERE tbTextItems.FileID = " & sValue & ";"
        ExecuteNonQuery(sSQL)

        sSQL = "DELETE FROM tbBlock_Definitions WHERE tbBlock_Definitions.FileID = " & sValue & ";"
        ExecuteNonQuery(sSQL)

        sSQL = "DELETE FROM tbBlock_References WHERE tbBlock_References.FileID = " & sValue & ";"
        ExecuteNonQuery(sSQL)

        sSQL = "DELETE FROM tbFiles WHERE tbFiles.FileID = " & sValue & ";"
        ExecuteNonQuery(sSQL)

        sSQL = "DELETE FROM tbLayers WHERE tbLayers.FileID = " & sValue & ";"
        ExecuteNonQuery(sSQL)

    End Sub

    ''' <summary>
    ''' Fills the five ByRef labels with each table's row count. The spaces inside the literals line
    ''' up the numbers when the labels are shown stacked. When a count comes back below zero, a
    ''' message box appears and that label keeps the value it was passed.
    ''' </summary>
    Public Sub ReadTotals(ByRef sFiles As String, ByRef sBlockDefinitions As String, ByRef sBlockReferences As String, ByRef sTextItems As String, ByRef sLayers As String)

        Dim lCount As Long
        Dim sTableName As String

        sTableName = "tbFiles"
        lCount = GetFilesCount(sTableName)
        If lCount < 0 Then
            MsgBox("Error executing query: Files")
        Else
            sFiles = "Total Files:                             " & lCount.ToString
        End If

        sTableName = "tbBlock_Definitions"
        lCount = GetFilesCount(sTableName)
        If lCount < 0 Then
            MsgBox("Error executing query: Block Definitions")
        Else
            sBlockDefinitions = "Total Block Definitions:          " & lCount.ToString
        End If

        sTableName = "tbBlock_References"
        lCount = GetFilesCount(sTableName)
        If lCount < 0 Then
            MsgBox("Error executing query: Block References")
        Else
            sBlockReferences = "Total Block References:        " & lCount.ToString
        End If

        sTableName = "tbTextItems"
        lCount = GetFilesCount(sTableName)
        If lCount < 0 Then
            MsgBox("Error executing query: Text")
        Else
            sTextItems = "Total Text Items:                    " & lCount.ToString
        End If

        sTableName = "tbLayers"
        lCount = GetFilesCount(sTableName)
        If lCount < 0 Then
            MsgBox("Error executing query: Layers")
        Else
            sLayers = "Total Layers:                          " & lCount.ToString
        End If

    End Sub

    ''' <summary>
    ''' sTableName is concatenated as is, so it must name a table with a FileID column. COUNT skips
    ''' rows whose FileID is NULL. The single result cell goes through CInt before being returned as
    ''' a Long, and an empty result gives 0.
    ''' </summary>
    Public Function GetFilesCount(ByRef sTableName As String) As Long

        Dim dtResult As DataTable

        Dim sSQL As String

        sSQL = "SELECT COUNT([FileID]) FROM " & sTableName
        dtResult = GetDataTable(sSQL)
        If dtResult.Rows.Count > 0 Then
            GetFilesCount = CInt(dtResult.Rows(0)(0))
        Else
            GetFilesCount = 0
        End If

    End Function

    ''' <summary>
    ''' Creates fresh, empty tables every call. The column names match what
    ''' InsertBlockDefinitionsData, InsertBlockReferencesData and InsertTextData read by name, so a
    ''' filled table of this shape can be passed straight to them.
    ''' </summary>
    Public Sub InitializeDataSets()

        m_dtFiles = New DataTable
        m_dtFiles.Columns.Add("FileID", GetType(System.Int32))
        m_dtFiles.Columns.Add("File_Path", GetType(System.String))
        m_dtFiles.Columns.Add("File_Name", GetType(System.String))
        m_dtFiles.Columns.Add("DateModified", GetType(System.String))
        m_dtFiles.Columns.Add("Message", GetType(System.String))

        m_dtBlockDef = New DataTable
        m_dtBlockDef.Columns.Add("FileID", GetType(System.Int32))
        m_dtBlockDef.Columns.Add("Name", GetType(System.String))

        m_dtBlockRef = New DataTable
        m_dtBlockRef.Columns.Add("FileID", GetType(System.Int32))
        m_dtBlockRef.Columns.Add("EffectiveName", GetType(System.String))

        m_dtLayers = New DataTable
        m_dtLayers.Columns.Add("FileID", GetType(System.Int32))
        m_dtLayers.Columns.Add("Name", GetType(System.String))

        m_dtText = New DataTable
        m_dtText.Columns.Add("FileID", GetType(System.Int32))
        m_dtText.Columns.Add("TextInModelSpace", GetType(System.String))
        m_dtText.Columns.Add("TextInPaperSpace", GetType(System.String))
        m_dtText.Columns.Add("TextInBlocks", GetType(System.String))

    End Sub


    ''' <summary>
    ''' Matches on the exact directory and file name pair with '=' rather than LIKE. An empty table
    ''' means the file is not indexed yet.
    ''' </summary>
    Public Function FindFileInDB(ByVal sDirectoryName As String, ByVal sFileName As String) As DataTable

        Dim sSQL As String

        sSQL = "SELECT * FROM tbFiles WHERE File_Path = '" & sDirectoryName.Replace("'", "''") & "' AND File_Name = '" & sFileName.Replace("'", "''") & "' ;"
        FindFileInDB = GetDataTable(sSQL)

    End Function
    ''' <summary>
    ''' Inserts the file row, then looks it up again by directory and name to learn the FileID the
    ''' database assigned. That lookup assumes the pair identifies one row, and it returns -1 if no
    ''' row is found. Any result other than one affected row throws, with the statement text in the
    ''' message.
    ''' </summary>
    Public Function InsertFileData(ByVal clsInfo As FileInfo, ByVal sDirectoryName As String, ByVal sReadEntitiesResult As String) As Integer

        Dim sSQL As String
        Dim dtLastWriteTime As DateTime = clsInfo.LastWriteTime

        ' DateModified stores the file's LastWriteTime as the text produced by
        ' Date_yyyy_MM_dd_HH_m_ss. Message stores the caller's read result, with its quotes
        ' doubled.
        sSQL = " INSERT INTO " &
                " tbFiles " &
                " ( " &
                " File_Path, " &
                " File_Name, " &
                " DateModified, " &
                " Message " &
                " )" &
                " VALUES ( " &
                " '" & Replace(sDirectoryName, "'", "''") & "', " &
                " '" & clsInfo.Name.Replace("'", "''") & "', " &
                " '" & Date_yyyy_MM_dd_HH_m_ss(dtLastWriteTime) & "', " &
                " '" & Replace(sReadEntitiesResult, "'", "''") & "' " &
                " ) "

        If ExecuteNonQuery(sSQL) <> 1 Then
            Throw New SystemException("ExecuteNonQuery(sSQL) <> 1: " & sSQL)
        End If

        Return Get_FileID(sDirectoryName, clsInfo.Name)

    End Function

    ''' <summary>
    ''' Same lookup as FindFileInDB, reduced to the FileID of the first returned row, or -1 when
    ''' nothing matches.
    ''' </summary>
    Public Function Get_FileID(ByVal sDirectoryName As String, ByVal sFileName As String) As Integer

        Dim sSQL As String
        Dim dt As DataTable

        sSQL = "SELECT * FROM tbFiles WHERE File_Path = '" & sDirectoryName.Replace("'", "''") & "' AND File_Name = '" & sFileName.Replace("'", "''") & "' ;"
        dt = GetDataTable(sSQL)
        If dt.Rows.Count > 0 Then
            Return CInt(dt.Rows(0)("FileID"))
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Writes every row of the table as one tbBlock_Definitions row under lFileID, inside a single
    ''' transaction. A file's definitions are therefore stored all together or not at all. An empty
    ''' table commits nothing and returns True.
    ''' </summary>
    Public Function InsertBlockDefinitionsData(ByRef dtBlockDefinitionsThisFile As DataTable, ByVal lFileID As Long) As Boolean

        Dim sSQL As String
        Dim command As New SQLiteCommand
        InsertBlockDefinitionsData = True

        ' Open and BeginTransaction sit outside the Try. An exception from either reaches the
        ' caller directly instead of producing a False result.
        Dim con As New SQLiteConnection(m_sConnectionString)
        con.Open()

        Dim myTrans As SQLiteTransaction = Nothing
        myTrans = con.BeginTransaction(IsolationLevel.ReadCommitted)

        command.Connection = con
        command.Transaction = myTrans

        Try
            For Each Row As DataRow In dtBlockDefinitionsThisFile.Rows
                ' Insert the row into the Database
                sSQL = " INSERT INTO " &
                        " tbBlock_Definitions " &
                        " ( " &
                        " FileID, " &
                        " Name " &
                        " )" &
                        " VALUES ( " &
                        " " & lFileID.ToString & ", " &
                        " '" & Row.Item("Name").ToString.Replace("'", "''") & "' " &
                        " ) "
                command.CommandText = sSQL
                command.ExecuteNonQuery()
            Next Row
            myTrans.Commit()
        Catch ex As Exception
            InsertBlockDefinitionsData = False
            Try
                ' A rollback can itself fail, for example when the connection is already gone.
                ' That second error is reported only while the transaction still has a connection,
                ' and then handling carries on to the original error.
                myTrans.Rollback()
            Catch exRollback As Exception
                ' This catch block will handle any errors that may have occurred
                ' on the server that would cause the rollback to fail, such as
                ' a closed connection.
                If Not myTrans.Connection Is Nothing Then
                    FormatErrorText(exRollback, "An exception of type " & exRollback.GetType().ToString() &
                        " was encountered while attempting to roll back the transaction.")
                End If
            End Try
            ' When FormatErrorText returns True, End stops the whole program immediately. The
            ' Finally block is not a guarantee in that case.
            If FormatErrorText(ex, "") Then
                End
            End If
        Finally
            ' The connection is closed on every path that leaves the Try normally or by exception,
            ' since each call opens its own.
            con.Close()
        End Try

    End Function

    ''' <summary>
    ''' Follows the same transaction, rollback and error pattern as InsertBlockDefinitionsData, but
    ''' writes EffectiveName into tbBlock_References.
    ''' </summary>
    Public Function InsertBlockReferencesData(ByRef dtBlockReferencesThisFile As DataTable, ByVal lFileID As Long) As Boolean

        Dim sSQL As String
        Dim command As New SQLiteCommand
        InsertBlockReferencesData = True

        Dim con As New SQLiteConnection(m_sConnectionString)
        con.Open()

        Dim myTrans As SQLiteTransaction = Nothing
        myTrans = con.BeginTransaction(IsolationLevel.ReadCommitted)

        command.Connection = con
        command.Transaction = myTrans

        Try
            For Each Row As DataRow In dtBlockReferencesThisFile.Rows
                ' Insert the row into the Database
                sSQL = " INSERT INTO " &
                        " tbBlock_References " &
                        " ( " &
                        " FileID, " &
                        " EffectiveName " &
                        " )" &
                        " VALUES ( " &
                        " " & lFileID.ToString & ", " &
                        " '" & Row.Item("EffectiveName").ToString.Replace("'", "''") & "' " &
                        " ) "


                command.CommandText = sSQL
                command.ExecuteNonQuery()
            Next Row
            myTrans.Commit()
        Catch ex As Exception
            InsertBlockReferencesData = False
            Try
                myTrans.Rollback()
            Catch exRollback As Exception
                ' This catch block will handle any errors that may have occurred
                ' on the server that would cause the rollback to fail, such as
                ' a closed connection.
                If Not myTrans.Connection Is Nothing Then
                    FormatErrorText(exRollback, "An exception of type " & exRollback.GetType().ToString() &
                        " was encountered while attempting to roll back the transaction.")
                End If
            End Try
            If FormatErrorText(ex, "") Then
                End
            End If
        Finally
            con.Close()
        End Try

    End Function

    ''' <summary>
    ''' Follows the same transaction pattern as InsertBlockDefinitionsData. Each row supplies the
    ''' three text columns, and a DBNull cell is stored as an empty string.
    ''' </summary>
    Public Function InsertTextData(ByRef dtTextThisFile As DataTable, ByVal lFileID As Long) As Boolean

        Dim sSQL As String
        Dim command As New SQLiteCommand
        InsertTextData = True

        Dim con As New SQLiteConnection(m_sConnectionString)
        con.Open()

        Dim myTrans As SQLiteTransaction = Nothing
        myTrans = con.BeginTransaction(IsolationLevel.ReadCommitted)

        command.Connection = con
        command.Transaction = myTrans

        Try
            For Each Row As DataRow In dtTextThisFile.Rows
                ' Insert the row into the Database
                sSQL = " INSERT INTO " &
                        " tbTextItems " &
                        " ( " &
                        " FileID, " &
                        " TextInModelSpace, " &
                        " TextInPaperSpace, " &
                        " TextInBlocks " &
                        " )" &
                        " VALUES ( " &
                        " " & lFileID.ToString & ", " &
                        " '" & Row.Item("TextInModelSpace").ToString.Replace("'", "''") & "', " &
                        " '" & Row.Item("TextInPaperSpace").ToString.Replace("'", "''") & "', " &
                        " '" & Row.Item("TextInBlocks").ToString.Replace("'", "''") & "' " &
                        " ) "


                command.CommandText = sSQL
                command.ExecuteNonQuery()
            Next Row
            myTrans.Commit()
        Catch ex As Exception
            InsertTextData = False
            Try
                myTrans.Rollback()
            Catch exRollback As Exception
                ' This catch block will handle any errors that may have occurred
                ' on the server that would cause the rollback to fail, such as
                ' a closed connection.
                If Not myTrans.Connection Is Nothing Then
                    FormatErrorText(exRollback, "An exception of type " & exRollback.GetType().ToString() &
                        " was encountered while attempting to roll back the transaction.")
                End If
            End Try
            If FormatErrorText(ex, "") Then
                End
            End If
        Finally
            con.Close()
        End Try

    End Function


    ''' <summary>
    ''' Refreshes a file that is already indexed by rewriting its Message and its DateModified from
    ''' the file's current LastWriteTime. An unknown FileID changes 0 rows and so throws, as does
    ''' any count other than 1.
    ''' </summary>
    Public Function UpdateFileMessage(ByVal clsInfo As FileInfo, ByVal iFileID As Integer, ByVal sMessage As String) As Integer

        Dim sSQL As String
        Dim dtLastWriteTime As DateTime = clsInfo.LastWriteTime

        sSQL = " UPDATE " &
                " tbFiles " &
                " SET " &
                " Message = '" & Replace(sMessage, "'", "''") & "'," &
                " DateModified = '" & Date_yyyy_MM_dd_HH_m_ss(dtLastWriteTime) & "' " &
                " WHERE " &
                " FileID = " & iFileID.ToString

        If ExecuteNonQuery(sSQL) <> 1 Then
            Throw New SystemException("ExecuteNonQuery(sSQL) <> 1: " & sSQL)
        End If

    End Function


    ''' <summary>
    ''' Removes the child rows for one file but keeps its tbFiles row, so the same FileID can
    ''' receive freshly read rows. No transaction wraps the statements, and each delete stands on
    ''' its own.
    ''' </summary>
    Public Function DeleteEntitiesData(ByVal iFileID As Integer) As Boolean

        Dim sSQL As String

        sSQL = "DELETE FROM tbBlock_Definitions" & _
               " WHERE FileID = " & iFileID & " ;"
        ExecuteNonQuery(sSQL)

        sSQL = "DELETE FROM tbBlock_Definitions" & _
              " WHERE FileID = " & iFileID & " ;"
        ExecuteNonQuery(sSQL)

        sSQL = "DELETE FROM tbBlock_References" & _
              " WHERE FileID = " & iFileID & " ;"
        ExecuteNonQuery(sSQL)

        sSQL = "DELETE FROM tbTextItems" & _
               " WHERE FileID = " & iFileID & " ;"
        ExecuteNonQuery(sSQL)

        sSQL = "DELETE FROM tbLayers" & _
             " WHERE FileID = " & iFileID & " ;"
        ExecuteNonQuery(sSQL)

    End Function

    ''' <summary>
    ''' Empties all five tables one statement at a time. If a later delete fails, the earlier tables
    ''' stay empty.
    ''' </summary>
    Public Sub DeleteAllExistingData()

        Dim sTableName As String

        sTableName = "tbFiles"
        DeleteAllTableRows(sTableName)

        sTableName = "tbBlock_Definitions"
        DeleteAllTableRows(sTableName)

        sTableName = "tbBlock_References"
        DeleteAllTableRows(sTableName)

        sTableName = "tbTextItems"
        DeleteAllTableRows(sTableName)

        sTableName = "tbLayers"
        DeleteAllTableRows(sTableName)

    End Sub

    ''' <summary>
    ''' sTableName is concatenated unquoted, so it must be a plain table name. The result is
    ''' whatever the inherited ExecuteNonQuery reports, which InsertFileData and UpdateFileMessage
    ''' treat as an affected-row count.
    ''' </summary>
    Public Function DeleteAllTableRows(ByRef sTableName As String) As Long

        Dim sSQL As String

        sSQL = "DELETE FROM " & sTableName & " ;"

        Return ExecuteNonQuery(sSQL)

    End Function

End Class
