Imports DWG_Indexer

Public Class DWGIndexerTests
    Private ReadOnly m_sHome As String = NewFolder()
    Private ReadOnly m_sDrawings As String = NewFolder()
    Private ReadOnly m_sDB As String = NewFolder()

    <Fact>
    Public Sub StartCreatesTheFiveTablesAndPrintsZeroTotals()
        Dim sOut As String = RunIndexer(m_sHome, m_sDrawings, m_sDB)
        Dim tables As DataTable = clsSQLite.GetSchemaTables(m_sDB, "DWG_Search.db", Password)
        Assert.Equal({"tbBlock_Definitions", "tbBlock_References", "tbFiles", "tbLayers", "tbTextItems"}, tables.Rows.Cast(Of DataRow).Select(Function(r) r("TABLE_NAME").ToString).OrderBy(Function(s) s, StringComparer.Ordinal))
        ' Splitting on LF leaves a CR that Trim removes; dropping " 0" leaves the bare label only
        ' when the total is zero, so "Total Files:    10" would fail.
        Assert.Equal({"Total Files:", "Total Block Definitions:", "Total Block References:", "Total Text Items:", "Total Layers:"},
                     sOut.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) s.Replace(" 0", "").Trim))
    End Sub

    <Fact>
    Public Sub AnExpiredTrialRefusesToIndex()
        Dim name As Reflection.AssemblyName = GetType(clsSQLite).Assembly.GetName()
        ' The settings key comes from the indexer assembly's name plus its major version (App at
        ' 2.5 gives App2), passed with TrialManager.EncryptionKey to SymmCrypto.e.
        Dim sAppKey As String = TrialManager.SymmCrypto.e(name.Name & name.Version.Major.ToString, TrialManager.EncryptionKey)
        SaveSetting(sAppKey, "position", "02", Today.AddDays(-40).ToString("yyyy-MM-dd"))
        SaveSetting(sAppKey, "position", "03", "1")
        WriteDrawing(m_sDrawings & "A1.dwg", {"Walls"}, {})
        Dim sOut As String = RunIndexer(Environment.GetEnvironmentVariable("HOME"), m_sDrawings, m_sDB)
        ' Cleared right after the run and before the asserts, so a failed assert still leaves no
        ' trial settings behind.
        DeleteSetting(sAppKey)

        Assert.DoesNotContain("Total Files", sOut)
        ' The trial check comes before any database call in Main, so not even an empty database
        ' may exist.
        Assert.False(IO.File.Exists(m_sDB & "DWG_Search.db"))
    End Sub

    <Fact>
    Public Sub NewDrawingsAreIndexed()
        ' As the expected rows show, Door:D1 defines block Door holding the text D1, and a :paper
        ' suffix places an item in paper space.
        WriteDrawing(m_sDrawings & "A1.dwg", {"0", "Walls"}, {"Door:D1"}, "TEXT:Hello model", "MTEXT:Title:paper", "INSERT:Door", "INSERT:Window:paper")
        WriteDrawing(m_sDrawings & "sub/B2.dwg", {"Pipes"}, {}, "TEXT:Pump")
        Dim sOut As String = RunIndexer(m_sHome, m_sDrawings, m_sDB)

        ' Four texts: Hello model, Title in paper space, D1 inside block Door, and Pump in B2.
        Assert.Contains("Total Text Items:                    4", sOut)
        ' File_Path keeps its trailing separator, so B2's path ends in sub/.
        Assert.Equal({"A1.dwg|" & m_sDrawings & "|OK", "B2.dwg|" & m_sDrawings & "sub/|OK"}, Query(m_sDB, "SELECT File_Name, File_Path, Message FROM tbFiles"))
        Assert.Equal({"A1.dwg|0", "A1.dwg|Walls", "B2.dwg|Pipes"}, Query(m_sDB, "SELECT File_Name, Name FROM tbLayers INNER JOIN tbFiles USING (FileID)"))
        Assert.Equal({"A1.dwg|Door"}, Query(m_sDB, "SELECT File_Name, Name FROM tbBlock_Definitions INNER JOIN tbFiles USING (FileID)"))
        ' Window has no definition in A1, yet its paper-space reference is recorded like the
        ' model-space Door.
        Assert.Equal({"A1.dwg|Door", "A1.dwg|Window"}, Query(m_sDB, "SELECT File_Name, EffectiveName FROM tbBlock_References INNER JOIN tbFiles USING (FileID)"))
        ' Empty text columns show as nothing between the bars.
        Assert.Equal({"A1.dwg|Hello model||", "A1.dwg||Title|", "A1.dwg|||D1", "B2.dwg|Pump||"}, Query(m_sDB, "SELECT File_Name, TextInModelSpace, TextInPaperSpace, TextInBlocks FROM tbTextItems INNER JOIN tbFiles USING (FileID)"))
    End Sub

    <Fact>
    Public Sub OnlyADrawingWhoseWriteTimeChangedIsReadAgain()
        WriteDrawing(m_sDrawings & "A1.dwg", {"Walls"}, {}, "TEXT:Old A")
        WriteDrawing(m_sDrawings & "B2.dwg", {"Pipes"}, {}, "TEXT:Old B")
        RunIndexer(m_sHome, m_sDrawings, m_sDB)
        ' After both files are rewritten, A1 gets this time plus an hour and B2 gets this very
        ' time, so only A1's stored write time no longer matches.
        Dim dWriteTime As Date = IO.File.GetLastWriteTime(m_sDrawings & "B2.dwg")
        WriteDrawing(m_sDrawings & "A1.dwg", {"Roof"}, {}, "TEXT:New A")
        IO.File.SetLastWriteTime(m_sDrawings & "A1.dwg", dWriteTime.AddHours(1))
        WriteDrawing(m_sDrawings & "B2.dwg", {"Cables"}, {}, "TEXT:New B")
        IO.File.SetLastWriteTime(m_sDrawings & "B2.dwg", dWriteTime)
        RunIndexer(m_sHome, m_sDrawings, m_sDB)

        Assert.Equal({"A1.dwg|Roof", "B2.dwg|Pipes"}, Query(m_sDB, "SELECT File_Name, Name FROM tbLayers INNER JOIN tbFiles USING (FileID)"))
        Assert.Equal({"A1.dwg|New A", "B2.dwg|Old B"}, Query(m_sDB, "SELECT File_Name, TextInModelSpace FROM tbTextItems INNER JOIN tbFiles USING (FileID)"))
        ' Stored as the write time's ToString, hence the same formatting here.
        Assert.Equal({"A1.dwg|" & dWriteTime.AddHours(1).ToString, "B2.dwg|" & dWriteTime.ToString}, Query(m_sDB, "SELECT File_Name, LastWriteTime FROM tbFiles"))
    End Sub

    <Fact>
    Public Sub NewEmptiesTheDatabaseFirst()
        WriteDrawing(m_sDrawings & "old/A1.dwg", {"Walls"}, {"Door"}, "TEXT:A", "INSERT:Door")
        RunIndexer(m_sHome, m_sDrawings & "old", m_sDB)
        WriteDrawing(m_sDrawings & "new/B2.dwg", {"Pipes"}, {}, "TEXT:B")
        ' /new empties the database even of A1, whose file still exists, because this run scans
        ' only the new folder.
        RunIndexer(m_sHome, m_sDrawings & "new", m_sDB, "/new")

        Assert.Equal({"B2.dwg"}, Query(m_sDB, "SELECT File_Name FROM tbFiles"))
        Assert.Equal({"Pipes"}, Query(m_sDB, "SELECT Name FROM tbLayers"))
        Assert.Equal({"B"}, Query(m_sDB, "SELECT TextInModelSpace FROM tbTextItems"))
        ' B2 has neither definitions nor references, and A1's were emptied, so both tables
        ' together yield no row.
        Assert.Empty(Query(m_sDB, "SELECT * FROM tbBlock_Definitions UNION ALL SELECT * FROM tbBlock_References"))
    End Sub

    <Fact>
    Public Sub AnUnreadableDrawingIsRecordedWithItsErrorAndTheOthersIndexed()
        ' The stub rejects these bytes as not DXF text, so A1's row keeps the error while B2 is
        ' still indexed.
        IO.File.WriteAllBytes(m_sDrawings & "A1.dwg", {0, 1, 2, 255, 10, 13})
        WriteDrawing(m_sDrawings & "B2.dwg", {"Pipes"}, {}, "TEXT:B")
        RunIndexer(m_sHome, m_sDrawings, m_sDB)

        Dim sFiles() As String = Query(m_sDB, "SELECT File_Name, Message FROM tbFiles")
        Assert.StartsWith("A1.dwg|Cannot open ", sFiles(0))
        Assert.Equal("B2.dwg|OK", sFiles(1))
        Assert.Equal({"B2.dwg|Pipes"}, Query(m_sDB, "SELECT File_Name, Name FROM tbLayers INNER JOIN tbFiles USING (FileID)"))
        Assert.Equal({"B2.dwg|B"}, Query(m_sDB, "SELECT File_Name, TextInModelSpace FROM tbTextItems INNER JOIN tbFiles USING (FileID)"))
    End Sub
End Class
