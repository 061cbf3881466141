' Settings and databases are shared state, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Helpers
    Public Const Password As String = "9RmcU"

    ''' <summary>A new empty folder, ending with the separator.</summary>
    Public Function NewFolder() As String
        Dim sFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "dwgtest-" & Guid.NewGuid.ToString("N")) & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(sFolder)
        Return sFolder
    End Function

    ''' <summary>Starts DWGIndexer.exe as a user does, with its own HOME, and returns what it printed.</summary>
    Public Function RunIndexer(sHome As String, ParamArray args() As String) As String
        Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Helpers).Assembly.Location), "DWGIndexer.exe") & """ " & String.Join(" ", args.Select(Function(a) """" & a & """")))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        psi.EnvironmentVariables("HOME") = sHome
        psi.EnvironmentVariables.Remove("DISPLAY")
        Using p As Process = Process.Start(psi)
            p.StandardError.ReadToEndAsync()
            Dim sOut As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return sOut
        End Using
    End Function

    Public Function Connection(sDBFolder As String) As String
        Return "Data Source=" & sDBFolder & "DWG_Search.db;Version=3;Password=" & Password & ";"
    End Function
End Module

Module Drawings
    ''' <summary>
    ''' Writes a DXF text that the AutoCAD stand-in reads: layers; blocks as "name" or "name:text";
    ''' entities as "TEXT:text", "MTEXT:text:paper" (in paper space) or "INSERT:block".
    ''' </summary>
    Public Sub WriteDrawing(sPath As String, sLayers() As String, sBlocks() As String, ParamArray sEntities() As String)
        Dim sb As New Text.StringBuilder("0|SECTION|2|TABLES|0|TABLE|2|LAYER|")
        For Each sLayer As String In sLayers
            sb.Append("0|LAYER|2|" & sLayer & "|")
        Next
        sb.Append("0|ENDTAB|0|ENDSEC|0|SECTION|2|BLOCKS|0|BLOCK|2|*Model_Space|0|ENDBLK|")
        For Each sBlock As String In sBlocks
            Dim a() As String = sBlock.Split(":"c)
            sb.Append("0|BLOCK|2|" & a(0) & "|" & If(a.Length > 1, "0|TEXT|1|" & a(1) & "|", "") & "0|ENDBLK|")
        Next
        sb.Append("0|ENDSEC|0|SECTION|2|ENTITIES|")
        For Each sEntity As String In sEntities
            Dim a() As String = sEntity.Split(":"c)
            sb.Append("0|" & a(0) & "|" & If(a.Length > 2, "67|1|", "") & If(a(0) = "INSERT", "2|", "1|") & a(1) & "|")
        Next
        sb.Append("0|ENDSEC|0|EOF|")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sPath))
        IO.File.WriteAllText(sPath, sb.ToString.Replace("|", vbLf))
    End Sub

    ''' <summary>The rows of a query on DWG_Search.db, each as its values joined by "|", sorted.</summary>
    Public Function Query(sDBFolder As String, sSQL As String) As String()
        Dim dt As DataTable = New DWG_Indexer.clsSQLite(Connection(sDBFolder)).GetDataTable(sSQL)
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray
    End Function
End Module
