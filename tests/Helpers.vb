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
        psi.EnvironmentVariables("HOME") = sHome
        Using p As Process = Process.Start(psi)
            Dim sOut As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return sOut
        End Using
    End Function

    Public Function Connection(sDBFolder As String) As String
        Return "Data Source=" & sDBFolder & "DWG_Search.db;Version=3;Password=" & Password & ";"
    End Function
End Module
