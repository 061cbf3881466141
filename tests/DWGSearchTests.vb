Imports DWGSearch

''' <summary>DWGSearch's queries on a database that DWGIndexer built from drawings.</summary>
Public Class DWGSearchTests
    Private ReadOnly m_sDrawings As String = NewFolder()
    Private ReadOnly m_sDB As String = NewFolder()
    Private ReadOnly m_cSQLite_Local As clsSQLite_Local

    ''' <summary>
    ''' xUnit builds a new instance per test, so each test gets its own freshly indexed database of
    ''' these three drawings.
    ''' </summary>
    Public Sub New()
        WriteDrawing(m_sDrawings & "A1.dwg", {"Walls"}, {"Door"}, "TEXT:Hello model", "INSERT:Door")
        WriteDrawing(m_sDrawings & "B2.dwg", {"Walls"}, {}, "TEXT:Other text")
        WriteDrawing(m_sDrawings & "sub/C3.dwg", {"Pipes"}, {"Door"}, "MTEXT:Hello paper:paper", "INSERT:Door")
        RunIndexer(NewFolder(), m_sDrawings, m_sDB)
        m_cSQLite_Local = New clsSQLite_Local(Connection(m_sDB) & "New=False;Compress=True;")
    End Sub

    Private Function FileID(sFileName As String) As String
        Return Query(m_sDB, "SELECT FileID FROM tbFiles WHERE File_Name = '" & sFileName & "'")(0)
    End Function

    Private Shared Function Files(dt As DataTable) As String()
        ' Each drawing becomes path, name and FileID in one string, sorted ordinally so row order
        ' does not matter.
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) r("File_Path").ToString & r("File_Name").ToString & "|" & r("FileID").ToString).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray
    End Function

    <Fact>
    Public Sub ATextSearchWithAWildcardFindsTheDrawing()
        ' C3's paper-space text also starts with Hello, yet only A1 is expected back from this
        ' first argument.
        Dim dt As DataTable = m_cSQLite_Local.GetEntities("hello%", "", "", "", "", "", "", "")
        Assert.Equal({m_sDrawings & "A1.dwg|" & FileID("A1.dwg")}, Files(dt))
    End Sub

    <Fact>
    Public Sub ALayerWithABlockReferenceKeepsOnlyTheDrawingsThatHaveBoth()
        ' Walls matches A1 and B2, and Door matches A1 and C3; with both given, only A1 remains.
        Dim dt As DataTable = m_cSQLite_Local.GetEntities("", "", "", "Walls", "", "Door", "", "")
        Assert.Equal({m_sDrawings & "A1.dwg|" & FileID("A1.dwg")}, Files(dt))
    End Sub

    <Fact>
    Public Sub TheFullListCarriesEveryFile()
        Dim dt As DataTable = m_cSQLite_Local.GetEntities("", "", "", "", "", "", "", "")
        ' Empty criteria bring back every drawing, with C3's sub/ folder in its path.
        Assert.Equal({m_sDrawings & "A1.dwg|" & FileID("A1.dwg"), m_sDrawings & "B2.dwg|" & FileID("B2.dwg"), m_sDrawings & "sub/C3.dwg|" & FileID("C3.dwg")}, Files(dt))
    End Sub

    <Fact>
    Public Sub APurgeLeavesNoRowOfThatFile()
        Dim sFileID As String = FileID("C3.dwg")
        m_cSQLite_Local.DeleteOrphanFileEntries(sFileID)
        ' The file's own row and its rows in all four entity tables must be gone.
        For Each sTable As String In {"tbFiles", "tbBlock_Definitions", "tbBlock_References", "tbTextItems", "tbLayers"}
            Assert.Empty(Query(m_sDB, "SELECT * FROM " & sTable & " WHERE FileID = " & sFileID))
        Next
        Assert.Equal({"A1.dwg", "B2.dwg"}, Query(m_sDB, "SELECT File_Name FROM tbFiles"))
    End Sub

    <Fact>
    Public Sub TheLayersAreCountedClearedPerFileAndEmptiedWithTheRest()
        Dim sLayers As String = ""
        m_cSQLite_Local.ReadTotals("", "", "", "", sLayers)
        ' Three layer rows, one per drawing: Walls twice and Pipes; the empty strings stand for
        ' the totals not needed here.
        Assert.Equal("Total Layers:                          3", sLayers)
        m_cSQLite_Local.DeleteEntitiesData(CInt(FileID("C3.dwg")))
        ' Only C3's Pipes goes; the two Walls rows of A1 and B2 stay.
        Assert.Equal({"Walls", "Walls"}, Query(m_sDB, "SELECT Name FROM tbLayers"))
        m_cSQLite_Local.DeleteAllExistingData()
        Assert.Empty(Query(m_sDB, "SELECT Name FROM tbLayers"))
    End Sub
End Class
