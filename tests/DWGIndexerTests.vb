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
        Assert.Equal({"Total Files:", "Total Block Definitions:", "Total Block References:", "Total Text Items:", "Total Layers:"},
                     sOut.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) s.Replace(" 0", "").Trim))
    End Sub
End Class
