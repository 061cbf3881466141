''' <summary>
''' DWGIndexer.exe drawings_folder database_folder [/new]: keeps DWG_Search.db in the database
''' folder, which DWGSearch searches.
''' </summary>
Module modMain
    ''' <summary>The password of DWG_Search.db, the same as DWGSearch's Form1 uses.</summary>
    Private Const Password As String = "9RmcU"

    <STAThread()>
    Public Sub Main(args As String())
        SendAppStartPing()
        CheckTrialExpiry()
        ' When ein() is False and preatirziu() is below 1, only the tfr form is shown and Main
        ' returns before any argument or folder is touched.
        If Not ein() AndAlso preatirziu() < 1 Then
            Dim fr As New tfr
            fr.ShowDialog()
            Exit Sub
        End If
        If args.Length < 2 Then
            Console.WriteLine("Usage: DWGIndexer.exe <drawings folder> <database folder> [/new]")
            Exit Sub
        End If

        ' Gives a full path with exactly one trailing separator: both db and db/ become
        ' /full/path/db/, onto which DWG_Search.db is appended.
        Dim sDBPath As String = IO.Path.GetFullPath(args(1)).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(sDBPath)
        ' Runs on every start, also over a database from an earlier run; tbFiles holds one row per
        ' drawing, and the other four tables point to it by FileID.
        clsSQLite.CreateNewDatabaseAndTable(sDBPath, "DWG_Search.db", Password, "CREATE TABLE tbFiles (FileID INTEGER PRIMARY KEY, File_Path TEXT, File_Name TEXT, Message TEXT, LastWriteTime TEXT, Updt_Time TEXT, Updt_Pers INTEGER)")
        clsSQLite.AddTable(sDBPath, "DWG_Search.db", Password, "tbBlock_Definitions (ID INTEGER PRIMARY KEY, FileID INTEGER, Name TEXT, Updt_Time TEXT)")
        clsSQLite.AddTable(sDBPath, "DWG_Search.db", Password, "tbBlock_References (ID INTEGER PRIMARY KEY, FileID INTEGER, EffectiveName TEXT, Updt_Time TEXT)")
        clsSQLite.AddTable(sDBPath, "DWG_Search.db", Password, "tbTextItems (ID INTEGER PRIMARY KEY, FileID INTEGER, TextInModelSpace TEXT, TextInPaperSpace TEXT, TextInBlocks TEXT, Updt_Time TEXT)")
        clsSQLite.AddTable(sDBPath, "DWG_Search.db", Password, "tbLayers (ID INTEGER PRIMARY KEY, FileID INTEGER, Name TEXT, Updt_Time TEXT)")

        Dim cSQLite_Local As New clsSQLite_Local("Data Source=" & sDBPath & "DWG_Search.db;Version=3;Password=" & Password & ";")
        ' ToLower makes the switch case-insensitive, so /NEW works too.
        If args.Length > 2 AndAlso args(2).ToLower = "/new" Then cSQLite_Local.DeleteAllExistingData()
        cSQLite_Local.InitializeDataSets()

        ' Created lazily on the first drawing that needs reading and reused for the rest; if every
        ' drawing is unchanged, AutoCAD is never started or quit.
        Dim acadApp As Object = Nothing
        For Each sFile As String In IO.Directory.GetFiles(args(0), "*.dwg", IO.SearchOption.AllDirectories)
            Dim clsInfo As New IO.FileInfo(sFile)
            ' Stored with its trailing separator: DWGSearch appends the file name to File_Path.
            Dim sDirectory As String = clsInfo.DirectoryName & IO.Path.DirectorySeparatorChar
            Dim dtFound As DataTable = cSQLite_Local.FindFileInDB(sDirectory, clsInfo.Name)
            Dim iFileID As Integer
            ' An unchanged drawing, by the write time UpdateFileMessage stores, is skipped.
            If dtFound.Rows.Count > 0 AndAlso dtFound.Rows(0)("LastWriteTime").ToString = clsInfo.LastWriteTime.ToString Then Continue For

            ' Reached only by a new drawing or one whose write time text differs from the stored
            ' one; a rewritten file set back to its old write time is skipped.
            If acadApp Is Nothing Then acadApp = CreateObject("AutoCAD.Application")
            If dtFound.Rows.Count = 0 Then
                ' ReadDrawing runs first as an argument, filling the staging tables before the
                ' file row and its message are stored and the new FileID is returned.
                iFileID = cSQLite_Local.InsertFileData(clsInfo, sDirectory, ReadDrawing(acadApp, cSQLite_Local, clsInfo.FullName))
            Else
                iFileID = CInt(dtFound.Rows(0)("FileID"))
                ' A known drawing keeps its FileID; its old entity rows go before the fresh ones
                ' are inserted.
                cSQLite_Local.DeleteEntitiesData(iFileID)
                cSQLite_Local.UpdateFileMessage(clsInfo, iFileID, ReadDrawing(acadApp, cSQLite_Local, clsInfo.FullName))
            End If

            ' Rows are staged before a new drawing has an id, so each gets its FileID here.
            For Each dt As DataTable In {cSQLite_Local.Get_dtBlockDef, cSQLite_Local.Get_dtBlockRef, cSQLite_Local.Get_dtText, cSQLite_Local.Get_dtLayers}
                For Each row As DataRow In dt.Rows
                    row("FileID") = iFileID
                Next
            Next
            cSQLite_Local.Insert_BlockDef(cSQLite_Local.Get_dtBlockDef, iFileID)
            cSQLite_Local.Insert_BlockRef(cSQLite_Local.Get_dtBlockRef, iFileID)
            cSQLite_Local.Insert_TextItems(cSQLite_Local.Get_dtText, iFileID)
            cSQLite_Local.Insert_Layers(cSQLite_Local.Get_dtLayers, iFileID)
        Next
        If acadApp IsNot Nothing Then acadApp.Quit()

        Dim sFiles As String = "", sBlockDefinitions As String = "", sBlockReferences As String = "", sTextItems As String = "", sLayers As String = ""
        cSQLite_Local.ReadTotals(sFiles, sBlockDefinitions, sBlockReferences, sTextItems, sLayers)
        Console.WriteLine(sFiles & vbNewLine & sBlockDefinitions & vbNewLine & sBlockReferences & vbNewLine & sTextItems & vbNewLine & sLayers)
    End Sub

    ''' <summary>
    ''' Stages the drawing's block definitions, block references, texts and layers through AutoCAD's
    ''' automation. Returns "OK", or the error's text with nothing staged.
    ''' </summary>
    Private Function ReadDrawing(acadApp As Object, cSQLite_Local As clsSQLite_Local, sPath As String) As String
        Dim acadDoc As Object = Nothing
        Try
            acadDoc = acadApp.Documents.Open(sPath, True)
            For Each acadLayer As Object In acadDoc.Layers
                ' The first value stays empty; Main fills FileID by name later.
                cSQLite_Local.Get_dtLayers.Rows.Add(Nothing, acadLayer.Name)
            Next
            ' Layout blocks hold model and paper space, read below; they are no block definitions.
            For Each acadBlock As Object In acadDoc.Blocks
                If Not acadBlock.IsLayout Then
                    cSQLite_Local.Get_dtBlockDef.Rows.Add(Nothing, acadBlock.Name)
                    ' Block references nested in a definition are not recorded; only those in
                    ' model or paper space are.
                    StageEntities(cSQLite_Local, acadBlock, "TextInBlocks", False)
                End If
            Next
            StageEntities(cSQLite_Local, acadDoc.ModelSpace, "TextInModelSpace", True)
            StageEntities(cSQLite_Local, acadDoc.PaperSpace, "TextInPaperSpace", True)
            Return "OK"
        Catch ex As Exception
            ' Rows staged before the failure, such as layers already read, are dropped, so the
            ' file row gets the error text and no entity rows follow.
            For Each dt As DataTable In {cSQLite_Local.Get_dtBlockDef, cSQLite_Local.Get_dtBlockRef, cSQLite_Local.Get_dtText, cSQLite_Local.Get_dtLayers}
                dt.Clear()
            Next
            Return ex.Message
        Finally
            ' acadDoc is still Nothing when Open itself threw; otherwise the drawing is closed
            ' unsaved either way.
            If acadDoc IsNot Nothing Then acadDoc.Close(False)
        End Try
    End Function

    ''' <summary>Each text gets its own row, in the column of where it stands.</summary>
    Private Sub StageEntities(cSQLite_Local As clsSQLite_Local, acadEntities As Object, sTextColumn As String, bBlockReferences As Boolean)
        For Each acadEntity As Object In acadEntities
            Select Case acadEntity.ObjectName
                Case "AcDbText", "AcDbMText"
                    ' Only the named column is set; for example, a paper-space title gives a row
                    ' whose other two text columns stay empty.
                    Dim row As DataRow = cSQLite_Local.Get_dtText.NewRow
                    row(sTextColumn) = acadEntity.TextString
                    cSQLite_Local.Get_dtText.Rows.Add(row)
                Case "AcDbBlockReference"
                    If bBlockReferences Then cSQLite_Local.Get_dtBlockRef.Rows.Add(Nothing, acadEntity.EffectiveName)
            End Select
        Next
    End Sub
End Module
