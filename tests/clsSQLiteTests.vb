Imports DWG_Indexer

Public Class clsSQLiteTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own empty folder and t.db.
    ''' </summary>
    Private ReadOnly m_sFolder As String = NewFolder()

    ''' <summary>
    ''' An empty password leaves the Password clause out entirely. The tests expect -1 whenever the
    ''' database cannot be opened or read with that key.
    ''' </summary>
    Private Function CountRows(sPassword As String) As Long
        Dim sKey As String = If(sPassword = "", "", "Password=" & sPassword & ";")
        Return New clsSQLite("Data Source=" & m_sFolder & "t.db;Version=3;" & sKey).ExecuteScalar("SELECT COUNT(*) FROM tbT")
    End Function

    <Fact>
    Public Sub ADatabaseMadeUnderAPasswordOpensOnlyWithIt()
        clsSQLite.CreateNewDatabaseAndTable(m_sFolder, "t.db", "one", "CREATE TABLE tbT (ID INTEGER PRIMARY KEY, Name TEXT)")
        Assert.Equal(0L, CountRows("one"))
        ' A wrong password and no password both fail the same way, giving -1 rather than an
        ' exception.
        Assert.Equal(-1L, CountRows("two"))
        Assert.Equal(-1L, CountRows(""))
    End Sub

    <Fact>
    Public Sub ChangePasswordFromNoneAndFromAnother()
        clsSQLite.CreateNewDatabaseAndTable(m_sFolder, "t.db", "", "CREATE TABLE tbT (ID INTEGER PRIMARY KEY, Name TEXT)")
        ' The password can be added to a database made without one, and then replaced. After each
        ' change only the newest key reads the table.
        Assert.True(clsSQLite.ChangePassword(m_sFolder, "t.db", "", "one"))
        Assert.Equal(-1L, CountRows(""))
        Assert.Equal(0L, CountRows("one"))
        Assert.True(clsSQLite.ChangePassword(m_sFolder, "t.db", "one", "two"))
        Assert.Equal(-1L, CountRows("one"))
        Assert.Equal(0L, CountRows("two"))
    End Sub

    <Fact>
    Public Sub ParametersBindAnEmptyValueAsNull()
        clsSQLite.CreateNewDatabaseAndTable(m_sFolder, "t.db", "one", "CREATE TABLE tbT (ID INTEGER PRIMARY KEY, Name TEXT, Note TEXT)")
        Dim c As New clsSQLite("Data Source=" & m_sFolder & "t.db;Version=3;Password=one;")
        ' The empty string for @Note is stored as NULL, so the row matches "Note IS NULL" below
        ' and the count is 1.
        Assert.Equal(1, c.ExecuteNonQuery("INSERT INTO tbT (Name, Note) VALUES (@Name, @Note)", New KeyValuePair(Of String, Object)("Name", "A"), New KeyValuePair(Of String, Object)("Note", "")))
        Dim dt As DataTable = c.GetDataTable("SELECT Name FROM tbT WHERE Note IS NULL AND Name = @Name", New KeyValuePair(Of String, Object)("Name", "A"))
        Assert.Equal(1, dt.Rows.Count)
    End Sub

    <Fact>
    Public Sub LockingWriteScalarVacuumAndTheOldRead()
        clsSQLite.CreateNewDatabaseAndTable(m_sFolder, "t.db", "one", "CREATE TABLE tbT (ID INTEGER PRIMARY KEY, Name TEXT)")
        Dim c As New clsSQLite("Data Source=" & m_sFolder & "t.db;Version=3;Password=one;")
        ' ExecuteNonQueryLocking returns the number of rows affected. Vacuum returns 0 on success
        ' here.
        Assert.Equal(1, c.ExecuteNonQueryLocking("INSERT INTO tbT (Name) VALUES ('A')"))
        Assert.Equal(1L, CountRows("one"))
        Assert.Equal("A", c.GetDataTableOLD("SELECT Name FROM tbT").Rows(0)(0))
        Assert.Equal(0, c.Vacuum())
    End Sub

    <Fact>
    Public Sub SchemaListsTablesAndColumns()
        clsSQLite.CreateNewDatabaseAndTable(m_sFolder, "t.db", "one", "CREATE TABLE tbT (ID INTEGER PRIMARY KEY, Name TEXT)")
        ' AddTable takes only the table name and column list, without the CREATE TABLE prefix.
        clsSQLite.AddTable(m_sFolder, "t.db", "one", "tbU (ID INTEGER PRIMARY KEY, FileID INTEGER)")
        Dim tables As DataTable = clsSQLite.GetSchemaTables(m_sFolder, "t.db", "one")
        ' Table names are sorted before comparing, so the schema's own order does not matter.
        ' Column names are compared in the order they were declared.
        Assert.Equal({"tbT", "tbU"}, tables.Rows.Cast(Of DataRow).Select(Function(r) r("TABLE_NAME").ToString).OrderBy(Function(s) s))
        Dim columns As DataTable = clsSQLite.GetSchemaColumns(m_sFolder, "t.db", "one", "tbU")
        Assert.Equal({"ID", "FileID"}, columns.Rows.Cast(Of DataRow).Select(Function(r) r("COLUMN_NAME").ToString))
    End Sub
End Class
