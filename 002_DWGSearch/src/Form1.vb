' Searches a local, password-protected SQLite database of drawing content using eight text
' filters, and shows the matching files as clickable path and name links. Load builds the two link
' columns and runs the t / tfr check. It then makes sure a database path exists, asking for one
' through btnSettings_Click if not, and runs a first search. Each search that finds the database
' file rebuilds clsSQLite_Local from txtDBPathAndFileName, binds the returned DataTable to
' dgvMain, hides helper columns and ends with ResetInterface. On closing, a one-row table is
' passed to GeneralFunctions.StartPublish and the form settings are saved.
Imports System.Threading
Imports Base
Imports IoTIoP.Publish

Public Class Form1
    ''' <summary>
    ''' Settings helper shared by New, which loads the form's settings, and Form1_FormClosing, which
    ''' saves them back.
    ''' </summary>
    Private m_cMainFormSettings As clsMainFormSettings
    Private PerformanceTime As New Stopwatch
    ''' <summary>
    ''' Last result table; it becomes dgvMain's DataSource, so replacing it replaces every row in
    ''' the grid.
    ''' </summary>
    Private m_dtFiles As DataTable
    ''' <summary>
    ''' Goes into every connection string built in Form1_Load, btnSettings_Click and
    ''' btnSearch_Click, so all three open the database with the same password.
    ''' </summary>
    Private m_sPassword As String = "9RmcU"
    ''' <summary>
    ''' Nothing until a database file has been found; it is rebuilt after a file is picked and again
    ''' at the start of each search.
    ''' </summary>
    Private m_cSQLite_Local As clsSQLite_Local

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Logged before any settings or controls are touched, so a failure later in startup still
        ' follows a ProgramStart entry.
        clsLogToFile.WriteToErrorLog(clsLogToFile.Title.ProgramStart, "", "")

        m_cMainFormSettings = New clsMainFormSettings
        ' The filter boxes are cleared after this call, so every session starts with empty filters
        ' whatever the settings hold; txtDBPathAndFileName is not cleared, and Load reads it.
        m_cMainFormSettings.LoadFormSettings(Me)

        ' Spring lets the label take the free width of the status strip, so long messages show
        ' left-aligned across the bar.
        ToolStripStatusLabel1.Spring = True
        ToolStripStatusLabel1.TextAlign = ContentAlignment.MiddleLeft

        'clear
        txtTextModelSpace.Text = ""
        txtTextPaperSpace.Text = ""
        txtLayers.Text = ""
        txtTextInBlocks.Text = ""
        txtBlockDefinitions.Text = ""
        txtBlockReferences.Text = ""
        txtFilePath.Text = ""
        txtFileName.Text = ""
        Me.DoubleBuffered = True
        clsGradients.PaintControl(Me, Color.LightSkyBlue, Color.White)
    End Sub

    ''' <summary>
    ''' Order matters here: the form is shown but disabled, the splash is started, columns are set,
    ''' the t check runs, the database path is confirmed, and a first search fills the grid.
    ''' ResetInterface then re-enables everything.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load

        Me.Text = My.Application.Info.AssemblyName & " ~ Ver." &
            My.Application.Info.Version.Major.ToString & "." &
            My.Application.Info.Version.Minor.ToString & " ~ BriteVio"

        Me.ToolStripStatusLabel1.Text = "Initialisation..."
        Me.ToolStripStatusLabel1.ForeColor = Color.White
        Me.ToolStripStatusLabel1.BackColor = Color.Red

        Me.Cursor = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()


        ' Showing before disabling keeps the window visible but unusable during initialisation;
        ' ResetInterface at the end of Load sets Enabled back to True.
        Me.Show()
        Me.Enabled = False


        'Show the splash screen in a separate thread
        Dim SplashThread As New Thread(AddressOf ShowSplash)
        ' The splash's ShowDialog blocks its own thread rather than this one; the thread reference
        ' is not kept, so how long the splash stays up is left to frmSplashScreen.
        SplashThread.Start()


        '___________________________________________________
        'Set your HelpAndVerson: by passing your respective url
        HelpAndVersion1.Check("https://www.britevio.com/AutoCAD/" &
                              Me.GetType.Namespace & "/" & Me.GetType.Namespace & "Setup")

        '_________________________________________
        'SetToolTips
        ToolTip1.SetToolTip(GroupBox1, "You can use the % wildcard character.")

        ToolTip1.SetToolTip(txtTextModelSpace, "You can use the % wildcard character.")
        ToolTip1.SetToolTip(txtTextPaperSpace, "You can use the % wildcard character.")

        ToolTip1.SetToolTip(txtTextInBlocks, "You can use the % wildcard character.")
        ToolTip1.SetToolTip(txtLayers, "You can use the % wildcard character.")


        ToolTip1.SetToolTip(txtBlockDefinitions, "You can use the % wildcard character.")
        ToolTip1.SetToolTip(txtBlockReferences, "You can use the % wildcard character.")

        ToolTip1.SetToolTip(txtFilePath, "You can use the % wildcard character.")
        ToolTip1.SetToolTip(txtFileName, "You can use the % wildcard character.")

        ToolTip1.SetToolTip(btnSearch, "Press Search or Enter on your keyboard.")

        ToolTip1.SetToolTip(PictureBox1, "Click to go to home page: www.BriteVio.com")
        ToolTip1.SetToolTip(btnSettings, "Change database or its location.")

        '____________________________
        'Set Columns
        Dim l As New DataGridViewLinkColumn()
        l.DataPropertyName = "File_Path"
        l.Name = "File Path"
        l.HeaderText = "File Path"
        l.SortMode = DataGridViewColumnSortMode.Automatic
        l.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgvMain.Columns.Add(l)

        ' Starts from the grid's own style: Mono doesn't fill a blank font or colour from the grid.
        Dim dataGridViewCellStyle1 As DataGridViewCellStyle = New DataGridViewCellStyle(dgvMain.DefaultCellStyle)
        dataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.SkyBlue
        dgvMain.DefaultCellStyle = dataGridViewCellStyle1

        Dim l2 As New DataGridViewLinkColumn()
        l2.DataPropertyName = "File_Name"
        l2.Name = "File Name"
        l2.HeaderText = "File Name"
        l2.SortMode = DataGridViewColumnSortMode.Automatic
        l2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgvMain.Columns.Add(l2)
        dgvMain.DefaultCellStyle = dataGridViewCellStyle1

        ' btnr's visibility set here is the flag btnSearch_Click later reads to decide whether to
        ' run the t click check before searching.
        If Not t.ein() Then
            btnr.Visible = True
            t.preatirziu(Nothing)
            'Display options
            Dim fr As tfr = New tfr
            fr.ShowDialog()
            fr.Dispose()
        Else
            btnr.Visible = False
        End If

        ' An empty path and a path to a missing file get the same message and file dialog. If the
        ' dialog is cancelled, the path stays invalid, and the next If skips connecting and
        ' searching.
        If (txtDBPathAndFileName.Text.Length < 1) Then
            MsgBox("Database file not found." + Environment.NewLine + "Please select the location of the database extracted from the setup package!")
            btnSettings_Click(Nothing, Nothing)

        ElseIf Not IO.File.Exists(txtDBPathAndFileName.Text) Then
            MsgBox("Database file not found." + Environment.NewLine + "Please select the location of the database extracted from the setup package!")
            btnSettings_Click(Nothing, Nothing)
        End If

        If IO.File.Exists(txtDBPathAndFileName.Text) Then
            m_cSQLite_Local = New clsSQLite_Local("Data Source=" _
       + txtDBPathAndFileName.Text _
       + ";Version=3;Password=" _
       + m_sPassword + ";New=False;Compress=True;")

            ' The first search runs only when a database file exists; btnSearch_Click checks the
            ' path again and builds its own connection anyway.
            btnSearch_Click(Nothing, Nothing)

        End If

        ' Runs whether or not a database was found, so the form is always re-enabled at the end of
        ' Load.
        ResetInterface()
    End Sub

    Private Sub btnr_Click(sender As Object, e As EventArgs) Handles btnr.Click
        'Display options
        Dim fr As tfr = New tfr
        fr.ShowDialog()
        fr.Dispose()
    End Sub

    ''' <summary>
    ''' Runs on SplashThread, which stays busy until the splash dialog closes.
    ''' </summary>
    Private Sub ShowSplash()

        Dim frmSplash As New Base.frmSplashScreen
        frmSplash.ShowDialog()

    End Sub

    Private Sub btnSettings_Click(sender As Object, e As EventArgs) Handles btnSettings.Click
        OpenFileDialog1.Title = "Select location of database file (DWG_Search.db)"

        ' The filter lets the dialog show only files named exactly DWG_Search.db.
        OpenFileDialog1.Filter = "DWG_Search.db|DWG_Search.db"

        OpenFileDialog1.FileName = "DWG_Search.db"
        OpenFileDialog1.InitialDirectory = txtDBPathAndFileName.Text

        ' On Cancel, both the path and the current connection stay as they were.
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            txtDBPathAndFileName.Text = OpenFileDialog1.FileName

            m_cSQLite_Local = New clsSQLite_Local("Data Source=" _
                       + txtDBPathAndFileName.Text _
                       + ";Version=3;Password=" _
                       + m_sPassword + ";New=False;Compress=True;")

        End If

    End Sub

    Private Sub btnExit_Click(eventSender As Object, eventArgs As EventArgs) Handles btnExit.Click

        ' btnExit doubles as a Cancel button. Its caption is the state read here and in
        ' dgvMain_CellContentClick, and ResetInterface puts it back to Exit.
        If btnExit.Text = "Cancel" Then
            ResetInterface()
            btnExit.Text = "Exit"
        Else
            GC.Collect()
            Application.Exit()
        End If


    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        Process.Start("http://www.britevio.com")
    End Sub

    ''' <summary>
    ''' Every change rescans the whole text and warns at the first ' or [. The text is left
    ''' unchanged, so the search still receives it. Typing "ab'c" warns at the quote and again on
    ''' each later keystroke while the quote remains. The seven handlers below apply the same rule
    ''' to their own boxes.
    ''' </summary>
    Private Sub txtTextModelSpace_TextChanged(sender As Object, e As EventArgs) Handles txtTextModelSpace.TextChanged

        'check input valid
        For Each c As Char In txtTextModelSpace.Text
            If (c = "'" Or c = "[") Then
                MsgBox("Invalid character: " & c)
                Exit For
            End If
        Next
    End Sub

    Private Sub txtTextPaperSpace_TextChanged(sender As Object, e As EventArgs) Handles txtTextPaperSpace.TextChanged
        'check input valid
        For Each c As Char In txtTextPaperSpace.Text
            If (c = "'" Or c = "[") Then
                MsgBox("Invalid character: " & c)
                Exit For
            End If
        Next
    End Sub

    Private Sub txtTextInBlocks_TextChanged(sender As Object, e As EventArgs) Handles txtTextInBlocks.TextChanged
        'check input valid
        For Each c As Char In txtTextInBlocks.Text
            If (c = "'" Or c = "[") Then
                MsgBox("Invalid character: " & c)
                Exit For
            End If
        Next
    End Sub

    Private Sub txtLayers_TextChanged(sender As Object, e As EventArgs) Handles txtLayers.TextChanged
        'check input valid
        For Each c As Char In txtLayers.Text
            If (c = "'" Or c = "[") Then
                MsgBox("Invalid character: " & c)
                Exit For
            End If
        Next
    End Sub
    Private Sub txtBlockDefinitions_TextChanged(sender As Object, e As EventArgs) Handles txtBlockDefinitions.TextChanged

        'check input valid
        For Each c As Char In txtBlockDefinitions.Text
            If (c = "'" Or c = "[") Then
                MsgBox("Invalid character: " & c)
                Exit For
            End If
        Next

    End Sub

    Private Sub txtBlockReferences_TextChanged(sender As Object, e As EventArgs) Handles txtBlockReferences.TextChanged
        'check input valid
        For Each c As Char In txtBlockReferences.Text
            If (c = "'" Or c = "[") Then
                MsgBox("Invalid character: " & c)
                Exit For
            End If
        Next
    End Sub

    Private Sub txtFilePath_TextChanged(sender As Object, e As EventArgs) Handles txtFilePath.TextChanged
        'check input valid
        For Each c As Char In txtFilePath.Text
            If (c = "'" Or c = "[") Then
                MsgBox("Invalid character: " & c)
                Exit For
            End If
        Next
    End Sub

    Private Sub txtFileName_TextChanged(sender As Object, e As EventArgs) Handles txtFileName.TextChanged
        'check input valid
        For Each c As Char In txtFileName.Text
            If (c = "'" Or c = "[") Then
                MsgBox("Invalid character: " & c)
                Exit For
            End If
        Next
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        ' Guards calls that arrive before the window handle exists; from Form1_Load the handle is
        ' already created by Me.Show.
        If Not Me.IsHandleCreated Then Exit Sub
        Dim i As Integer

        ' Only when btnr is visible: t.InregClickuri runs on every search, and if t.lZileramase is
        ' below 1, the tfr dialog is shown and the search is abandoned.
        If btnr.Visible Then
            t.InregClickuri()
            If t.lZileramase < 1 Then
                'Display options
                Dim fr As tfr = New tfr
                fr.ShowDialog()
                fr.Dispose()
                Exit Sub
            End If
        End If


        If (txtDBPathAndFileName.Text.Length < 1) Then
            MsgBox("Database file not found." + Environment.NewLine + "Please select the location of the database extracted from the setup package!")
            btnSettings_Click(Nothing, Nothing)

        ElseIf Not IO.File.Exists(txtDBPathAndFileName.Text) Then
            MsgBox("Database file not found." + Environment.NewLine + "Please select the location of the database extracted from the setup package!")
            btnSettings_Click(Nothing, Nothing)
        End If

        If IO.File.Exists(txtDBPathAndFileName.Text) Then

            ' A fresh connection on each search means a path changed through btnSettings_Click
            ' takes effect on the next search.
            m_cSQLite_Local = New clsSQLite_Local("Data Source=" _
                       + txtDBPathAndFileName.Text _
                       + ";Version=3;Password=" _
                       + m_sPassword + ";New=False;Compress=True;")

            ToolStripStatusLabel1.Text = "Please wait. Searching..."
            ToolStripStatusLabel1.ForeColor = Color.White
            ToolStripStatusLabel1.BackColor = Color.Red

            Me.Cursor = Cursors.WaitCursor
            ' The query runs on the UI thread, so DoEvents is what lets the red status text and
            ' the wait cursor paint before it blocks.
            System.Windows.Forms.Application.DoEvents()

            ' All eight boxes are passed as typed, empty strings included; btnShowAllFiles_Click
            ' relies on all-empty filters to list every file.
            m_dtFiles = m_cSQLite_Local.GetEntities(txtTextModelSpace.Text, txtTextPaperSpace.Text, txtTextInBlocks.Text, txtLayers.Text,
                                                 txtBlockDefinitions.Text, txtBlockReferences.Text,
                                                 txtFilePath.Text, txtFileName.Text)

            dgvMain.DataBindings.Clear()
            dgvMain.DataSource = m_dtFiles

            ' Walks columns from last to first and hides names ending in ID or Val or containing
            ' an underscore. For example, FileID and File_Path are hidden while File Path stays
            ' visible. Hidden cells still hold values, which is how FileID reaches
            ' DeleteOrphanFileEntries.
            i = dgvMain.Columns.Count
            'Hide columns that end with ID or Val or contain _
            Do Until i < 1
                If dgvMain.Columns.Item(i - 1).Name.EndsWith("ID") OrElse dgvMain.Columns.Item(i - 1).Name.EndsWith("Val") OrElse dgvMain.Columns.Item(i - 1).Name.Contains("_") Then
                    dgvMain.Columns(dgvMain.Columns.Item(i - 1).Name).Visible = False
                End If

                i = i - 1
            Loop

            If dgvMain.Columns.Contains("File Path") Then
                dgvMain.Columns("File Path").Width = 120
            End If

            Dim alternatingCellStyle As New DataGridViewCellStyle()

            alternatingCellStyle.BackColor = Color.WhiteSmoke

            dgvMain.AlternatingRowsDefaultCellStyle = alternatingCellStyle

            ' The count is taken after binding, so it reflects the rows of the result just shown.
            lblTotalRows.Text = "Total: " & dgvMain.Rows.Count.ToString()

            ' Only searches that reach the database end here; if no file was found, the status,
            ' cursor and button are left as they were.
            ResetInterface()
        End If

    End Sub
    ''' <summary>
    ''' Lists every record through GetAllRec instead of the filters. It adds the link columns after
    ''' binding, with DataPropertyName values containing spaces, and its hide rule tests only ID and
    ''' Val endings. It has no Handles clause.
    ''' </summary>
    Private Sub btnShowAllFiles_ClickOLD(sender As Object, e As EventArgs)

        ToolStripStatusLabel1.Text = "Please wait. Searching..."
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red

        Me.Cursor = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        ClearFields()

        m_dtFiles = m_cSQLite_Local.GetAllRec()

        dgvMain.DataBindings.Clear()
        dgvMain.DataSource = m_dtFiles

        Dim l As New DataGridViewLinkColumn()
        l.DataPropertyName = "File Path"
        l.Name = "File Path"
        l.HeaderText = "File Path"
        l.SortMode = DataGridViewColumnSortMode.Automatic
        l.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgvMain.Columns.Add(l)

        Dim dataGridViewCellStyle1 As DataGridViewCellStyle = New DataGridViewCellStyle()
        dataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.SkyBlue
        dgvMain.DefaultCellStyle = dataGridViewCellStyle1

        Dim l2 As New DataGridViewLinkColumn()
        l2.DataPropertyName = "File Name"
        l2.Name = "File Name"
        l2.HeaderText = "File Name"
        l2.SortMode = DataGridViewColumnSortMode.Automatic
        l2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgvMain.Columns.Add(l2)
        dgvMain.DefaultCellStyle = dataGridViewCellStyle1


        Dim i As Integer
        'Hide columns that end with ID or Val
        i = dgvMain.Columns.Count
        Do Until i < 1

            If dgvMain.Columns.Item(i - 1).Name.EndsWith("ID") Or
                dgvMain.Columns.Item(i - 1).Name.EndsWith("Val") Then
                dgvMain.Columns(dgvMain.Columns.Item(i - 1).Name).Visible = False
            End If

            i = i - 1
        Loop

        If dgvMain.Columns.Contains("File Path") Then
            dgvMain.Columns("File Path").Width = 120
        End If

        Dim alternatingCellStyle As New DataGridViewCellStyle()

        alternatingCellStyle.BackColor = Color.WhiteSmoke

        dgvMain.AlternatingRowsDefaultCellStyle = alternatingCellStyle
        lblTotalRows.Text = "Total: " & dgvMain.Rows.Count.ToString()


        ResetInterface()
    End Sub
    ''' <summary>
    ''' Clearing the filters and calling btnSearch_Click sends "list all" down the same path as a
    ''' search, including the t check, the database path check and column hiding.
    ''' </summary>
    Private Sub btnShowAllFiles_Click(sender As Object, e As EventArgs) Handles btnListAllFiles.Click

        ClearFields()
        btnSearch_Click(Nothing, Nothing)

    End Sub
    Private Sub dgvMain_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvMain.CellContentClick


        ' A RowIndex of -1 means the header was clicked; sorting there must not be treated as a
        ' link.
        If e.RowIndex < 0 Then
            Exit Sub
        End If

        ' Opening files is refused while btnExit reads Cancel, which is the searching state.
        If btnExit.Text = "Cancel" Then
            MsgBox("The application cannot open files while searching!" & vbCr &
                   "You can press Cancel button or wait for the search to end, then click on links again to open files or folders.")
            Exit Sub
        End If

        Dim FilePath As String

        Try

            If dgvMain.Columns.Contains("File Path") OrElse dgvMain.Columns.Contains("File Name") Then
                If e.ColumnIndex = dgvMain.Columns("File Path").Index Then


                    ' The File Path cell is a folder; Process.Start on a folder path hands it to
                    ' the shell to open.
                    FilePath = dgvMain.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString()
                    If Not IO.Directory.Exists(FilePath) Then
                        If MsgBox("Folder:" + vbNewLine + FilePath + vbNewLine + "is not found. " + vbNewLine +
                                  "Do you wish to remove related data from the database?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            ' Removal uses the row's hidden FileID, and the search that follows
                            ' re-runs with the same filters so the deleted rows drop out of the
                            ' grid.
                            m_cSQLite_Local.DeleteOrphanFileEntries(dgvMain.Rows(e.RowIndex).Cells("FileID").Value.ToString())
                            btnSearch_Click(Nothing, Nothing)
                        End If

                    Else
                        Process.Start(FilePath)
                    End If


                ElseIf e.ColumnIndex = dgvMain.Columns("File Name").Index Then

                    ' The path and name are joined without a separator, so a stored path must end
                    ' with one: "C:\Dwg\" + "a.dwg" gives "C:\Dwg\a.dwg".
                    FilePath = dgvMain.Rows(e.RowIndex).Cells("File Path").Value.ToString() + dgvMain.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString()

                    If Not IO.File.Exists(FilePath) Then
                        If MsgBox("File:" + vbNewLine + FilePath + vbNewLine + "is not found. " + vbNewLine +
                                  "Do you wish to remove related data from the database?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            m_cSQLite_Local.DeleteOrphanFileEntries(dgvMain.Rows(e.RowIndex).Cells("FileID").Value.ToString())
                            btnSearch_Click(Nothing, Nothing)
                        End If

                    Else
                        Process.Start(FilePath)
                    End If

                End If
            End If
        Catch ex As Exception
            ' Any failure in the handler, such as a missing column or an empty cell, is shown in
            ' full rather than ending the program.
            MsgBox(ex.ToString())
        End Try

    End Sub
    ''' <summary>
    ''' Only TextBoxes placed directly in GroupBox1 are cleared. Each clear raises its TextChanged
    ''' handler, which finds no character to warn about.
    ''' </summary>
    Private Sub ClearFields()

        For Each c As Control In GroupBox1.Controls
            If TypeOf c Is TextBox Then
                c.Text = ""
            End If
        Next

    End Sub
    ''' <summary>
    ''' Shared end state for Load and for searches: the status returns to Ready, the wait cursor is
    ''' removed, and the form is re-enabled after Form1_Load disabled it.
    ''' </summary>
    Private Sub ResetInterface()
        ToolStripStatusLabel1.Text = "Ready !"
        ToolStripStatusLabel1.ForeColor = Color.FromName(System.Windows.Forms.Control.DefaultForeColor.Name)
        ToolStripStatusLabel1.BackColor = Color.FromKnownColor(System.Drawing.KnownColor.Control)

        Me.Cursor = Cursors.Default
        ' DoEvents lets the restored status and cursor paint before control returns to the caller.
        System.Windows.Forms.Application.DoEvents()
        Me.Enabled = True

        btnExit.Text = "Exit"
    End Sub
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Copy gives this handler its own table, so adding row 0 leaves the table returned by
        ' New_dtIotIoP untouched; every item below writes into that single row.
        Dim dt As DataTable = GeneralFunctions.New_dtIotIoP().Copy
        dt.Rows.Add()

        dt.Rows(0).Item("DataTypeId") = "MainForm_FormClosing"
        dt.Rows(0).Item("DeviceId") = My.Application.Info.AssemblyName
        dt.Rows(0).Item("DeviceVer") = My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString
        dt.Rows(0).Item("s1") = clsUtil.GetUserName
        dt.Rows(0).Item("s2") = clsUtil.GetMachineName
        dt.Rows(0).Item("s3") = fp.m_CpuID
        dt.Rows(0).Item("s4") = fp.m_BiosID
        dt.Rows(0).Item("s5") = fp.m_DiskID
        ' t.Get_IPAddress and t.preatirziu receive the table itself, and s9 is written only after
        ' preatirziu has run.
        t.Get_IPAddress(dt)
        dt.Rows(0).Item("s8") = TimeZoneInfo.Local.DisplayName

        t.preatirziu(dt)

        dt.Rows(0).Item("s9") = t.SymmCrypto.e(t.HardwareId, t.EncryptionKey)

        ' Publishing is started before the settings are saved and the ProgramEnd entry is logged.
        GeneralFunctions.StartPublish(dt)

        m_cMainFormSettings.SaveFormSettings(Me)
        clsLogToFile.WriteToErrorLog(clsLogToFile.Title.ProgramEnd, "", "")
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

End Class
