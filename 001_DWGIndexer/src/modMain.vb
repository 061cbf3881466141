''' <summary>
''' DWGIndexer.exe drawings_folder database_folder [/new]: keeps DWG_Search.db in the database
''' folder, which DWGSearch searches.
''' </summary>
Module modMain
    ''' <summary>The password of DWG_Search.db, the same as DWGSearch's Form1 uses.</summary>
    Private Const f As String = "9RmcU"

    <STAThread()>
    Public Sub Main(args As String())
        SendAppStartPing()
        CheckTrialExpiry()
        If Not ein() AndAlso preatirziu() < 1 Then
            Dim fr As New tfr
            fr.ShowDialog()
            Exit Sub
        End If
        If args.Length < 2 Then
            Console.WriteLine("Usage: DWGIndexer.exe <drawings folder> <database folder> [/new]")
            Exit Sub
        End If

        Dim sDBPath As String = IO.Path.GetFullPath(args(1)).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        clsSQLite.CreateNewDatabaseAndTable(sDBPath, "DWG_Search.db", f, "CREATE TABLE tbFiles (FileID INTEGER PRIMARY KEY, File_Path TEXT, File_Name TEXT, Message TEXT, LastWriteTime TEXT, Updt_Time TEXT, Updt_Pers INTEGER)")
        clsSQLite.AddTable(sDBPath, "DWG_Search.db", f, "tbBlock_Definitions (ID INTEGER PRIMARY KEY, FileID INTEGER, Name TEXT, Updt_Time TEXT)")
        clsSQLite.AddTable(sDBPath, "DWG_Search.db", f, "tbBlock_References (ID INTEGER PRIMARY KEY, FileID INTEGER, EffectiveName TEXT, Updt_Time TEXT)")
        clsSQLite.AddTable(sDBPath, "DWG_Search.db", f, "tbTextItems (ID INTEGER PRIMARY KEY, FileID INTEGER, TextInModelSpace TEXT, TextInPaperSpace TEXT, TextInBlocks TEXT, Updt_Time TEXT)")
        clsSQLite.AddTable(sDBPath, "DWG_Search.db", f, "tbLayers (ID INTEGER PRIMARY KEY, FileID INTEGER, Name TEXT, Updt_Time TEXT)")

        Dim cSQLite_Local As New clsSQLite_Local("Data Source=" & sDBPath & "DWG_Search.db;Version=3;Password=" & f & ";")
        Dim sFiles As String = "", sBlockDefinitions As String = "", sBlockReferences As String = "", sTextItems As String = "", sLayers As String = ""
        cSQLite_Local.ReadTotals(sFiles, sBlockDefinitions, sBlockReferences, sTextItems, sLayers)
        Console.WriteLine(sFiles & vbNewLine & sBlockDefinitions & vbNewLine & sBlockReferences & vbNewLine & sTextItems & vbNewLine & sLayers)
    End Sub
End Module
