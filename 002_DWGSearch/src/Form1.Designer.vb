<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.dgvMain = New System.Windows.Forms.DataGridView()
        Me.lblTotalRows = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnListAllFiles = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFilePath = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtLayers = New System.Windows.Forms.TextBox()
        Me.lblLayers = New System.Windows.Forms.Label()
        Me.txtTextInBlocks = New System.Windows.Forms.TextBox()
        Me.txtTextPaperSpace = New System.Windows.Forms.TextBox()
        Me.txtTextModelSpace = New System.Windows.Forms.TextBox()
        Me.txtBlockReferences = New System.Windows.Forms.TextBox()
        Me.txtBlockDefinitions = New System.Windows.Forms.TextBox()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.btnSettings = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.btnr = New System.Windows.Forms.Button()
        Me.lblDatabase = New System.Windows.Forms.Label()
        Me.txtDBPathAndFileName = New System.Windows.Forms.TextBox()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.txtBackGround = New System.Windows.Forms.TextBox()
        Me.LogButton1 = New Base.LogButton()
        Me.HelpAndVersion1 = New Base.HelpAndVersion()
        Me.Label8 = New System.Windows.Forms.Label()
        CType(Me.dgvMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgvMain
        '
        Me.dgvMain.AllowUserToAddRows = False
        Me.dgvMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgvMain.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvMain.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllHeaders
        Me.dgvMain.Location = New System.Drawing.Point(12, 243)
        Me.dgvMain.Name = "dgvMain"
        Me.dgvMain.Size = New System.Drawing.Size(1014, 361)
        Me.dgvMain.TabIndex = 0
        '
        'lblTotalRows
        '
        Me.lblTotalRows.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTotalRows.AutoSize = True
        Me.lblTotalRows.Location = New System.Drawing.Point(11, 607)
        Me.lblTotalRows.Name = "lblTotalRows"
        Me.lblTotalRows.Size = New System.Drawing.Size(43, 13)
        Me.lblTotalRows.TabIndex = 12
        Me.lblTotalRows.Text = "Total: 0"
        '
        'btnListAllFiles
        '
        Me.btnListAllFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnListAllFiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnListAllFiles.Location = New System.Drawing.Point(918, 215)
        Me.btnListAllFiles.Name = "btnListAllFiles"
        Me.btnListAllFiles.Size = New System.Drawing.Size(108, 23)
        Me.btnListAllFiles.TabIndex = 9
        Me.btnListAllFiles.Text = "List All Files"
        Me.btnListAllFiles.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnExit.Location = New System.Drawing.Point(916, 636)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(108, 23)
        Me.btnExit.TabIndex = 7
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 133)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 13)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "File Path"
        '
        'txtFilePath
        '
        Me.txtFilePath.Location = New System.Drawing.Point(6, 149)
        Me.txtFilePath.Name = "txtFilePath"
        Me.txtFilePath.Size = New System.Drawing.Size(500, 20)
        Me.txtFilePath.TabIndex = 5
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.txtLayers)
        Me.GroupBox1.Controls.Add(Me.lblLayers)
        Me.GroupBox1.Controls.Add(Me.txtTextInBlocks)
        Me.GroupBox1.Controls.Add(Me.txtTextPaperSpace)
        Me.GroupBox1.Controls.Add(Me.txtTextModelSpace)
        Me.GroupBox1.Controls.Add(Me.txtBlockReferences)
        Me.GroupBox1.Controls.Add(Me.txtBlockDefinitions)
        Me.GroupBox1.Controls.Add(Me.txtFileName)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.txtFilePath)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 27)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1009, 181)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Search Fields"
        '
        'txtLayers
        '
        Me.txtLayers.Location = New System.Drawing.Point(9, 71)
        Me.txtLayers.Name = "txtLayers"
        Me.txtLayers.Size = New System.Drawing.Size(991, 20)
        Me.txtLayers.TabIndex = 14
        '
        'lblLayers
        '
        Me.lblLayers.AutoSize = True
        Me.lblLayers.Location = New System.Drawing.Point(6, 55)
        Me.lblLayers.Name = "lblLayers"
        Me.lblLayers.Size = New System.Drawing.Size(33, 13)
        Me.lblLayers.TabIndex = 15
        Me.lblLayers.Text = "Layer"
        '
        'txtTextInBlocks
        '
        Me.txtTextInBlocks.Location = New System.Drawing.Point(658, 32)
        Me.txtTextInBlocks.Name = "txtTextInBlocks"
        Me.txtTextInBlocks.Size = New System.Drawing.Size(342, 20)
        Me.txtTextInBlocks.TabIndex = 2
        '
        'txtTextPaperSpace
        '
        Me.txtTextPaperSpace.Location = New System.Drawing.Point(332, 32)
        Me.txtTextPaperSpace.Name = "txtTextPaperSpace"
        Me.txtTextPaperSpace.Size = New System.Drawing.Size(320, 20)
        Me.txtTextPaperSpace.TabIndex = 1
        '
        'txtTextModelSpace
        '
        Me.txtTextModelSpace.Location = New System.Drawing.Point(6, 32)
        Me.txtTextModelSpace.Name = "txtTextModelSpace"
        Me.txtTextModelSpace.Size = New System.Drawing.Size(320, 20)
        Me.txtTextModelSpace.TabIndex = 0
        '
        'txtBlockReferences
        '
        Me.txtBlockReferences.Location = New System.Drawing.Point(512, 110)
        Me.txtBlockReferences.Name = "txtBlockReferences"
        Me.txtBlockReferences.Size = New System.Drawing.Size(491, 20)
        Me.txtBlockReferences.TabIndex = 4
        '
        'txtBlockDefinitions
        '
        Me.txtBlockDefinitions.Location = New System.Drawing.Point(6, 110)
        Me.txtBlockDefinitions.Name = "txtBlockDefinitions"
        Me.txtBlockDefinitions.Size = New System.Drawing.Size(500, 20)
        Me.txtBlockDefinitions.TabIndex = 3
        '
        'txtFileName
        '
        Me.txtFileName.Location = New System.Drawing.Point(512, 149)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(491, 20)
        Me.txtFileName.TabIndex = 6
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(655, 16)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(74, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Text in Blocks"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(329, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(104, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Text in Paper Space"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(105, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Text in Model Space"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(509, 94)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 13)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Block Reference"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 94)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(81, 13)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Block Definition"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(509, 133)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "File Name"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(971, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(56, 33)
        Me.PictureBox1.TabIndex = 26
        Me.PictureBox1.TabStop = False
        '
        'btnSettings
        '
        Me.btnSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSettings.Location = New System.Drawing.Point(346, 636)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(108, 23)
        Me.btnSettings.TabIndex = 27
        Me.btnSettings.Text = "Change File"
        Me.btnSettings.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 670)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1036, 22)
        Me.StatusStrip1.TabIndex = 28
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(45, 17)
        Me.ToolStripStatusLabel1.Text = "Ready !"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1036, 24)
        Me.MenuStrip1.TabIndex = 30
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'btnr
        '
        Me.btnr.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnr.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnr.Location = New System.Drawing.Point(688, 636)
        Me.btnr.Name = "btnr"
        Me.btnr.Size = New System.Drawing.Size(108, 23)
        Me.btnr.TabIndex = 31
        Me.btnr.Text = "Register"
        Me.btnr.UseVisualStyleBackColor = True
        '
        'lblDatabase
        '
        Me.lblDatabase.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDatabase.AutoSize = True
        Me.lblDatabase.Location = New System.Drawing.Point(11, 641)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.Size = New System.Drawing.Size(56, 13)
        Me.lblDatabase.TabIndex = 13
        Me.lblDatabase.Text = "Database:"
        '
        'txtDBPathAndFileName
        '
        Me.txtDBPathAndFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDBPathAndFileName.Location = New System.Drawing.Point(68, 638)
        Me.txtDBPathAndFileName.Name = "txtDBPathAndFileName"
        Me.txtDBPathAndFileName.ReadOnly = True
        Me.txtDBPathAndFileName.Size = New System.Drawing.Size(272, 20)
        Me.txtDBPathAndFileName.TabIndex = 14
        '
        'btnSearch
        '
        Me.btnSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSearch.Location = New System.Drawing.Point(802, 636)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(108, 23)
        Me.btnSearch.TabIndex = 32
        Me.btnSearch.Text = "Search"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'txtBackGround
        '
        Me.txtBackGround.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtBackGround.Enabled = False
        Me.txtBackGround.Location = New System.Drawing.Point(10, 638)
        Me.txtBackGround.Name = "txtBackGround"
        Me.txtBackGround.ReadOnly = True
        Me.txtBackGround.Size = New System.Drawing.Size(70, 20)
        Me.txtBackGround.TabIndex = 33
        Me.txtBackGround.TabStop = False
        '
        'LogButton1
        '
        Me.LogButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LogButton1.Location = New System.Drawing.Point(460, 636)
        Me.LogButton1.Name = "LogButton1"
        Me.LogButton1.Size = New System.Drawing.Size(108, 23)
        Me.LogButton1.TabIndex = 35
        '
        'HelpAndVersion1
        '
        Me.HelpAndVersion1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpAndVersion1.Location = New System.Drawing.Point(574, 636)
        Me.HelpAndVersion1.Name = "HelpAndVersion1"
        Me.HelpAndVersion1.Size = New System.Drawing.Size(108, 23)
        Me.HelpAndVersion1.TabIndex = 34
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(11, 226)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(321, 13)
        Me.Label8.TabIndex = 12
        Me.Label8.Text = "Doubleclick a File Path or a File Name to open the respective item."
        '
        'Form1
        '
        Me.AcceptButton = Me.btnSearch
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1036, 692)
        Me.Controls.Add(Me.LogButton1)
        Me.Controls.Add(Me.HelpAndVersion1)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.btnr)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.btnSettings)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblDatabase)
        Me.Controls.Add(Me.dgvMain)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.lblTotalRows)
        Me.Controls.Add(Me.btnListAllFiles)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.txtDBPathAndFileName)
        Me.Controls.Add(Me.txtBackGround)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(750, 440)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Form1"
        CType(Me.dgvMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvMain As System.Windows.Forms.DataGridView
    Friend WithEvents lblTotalRows As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnListAllFiles As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFilePath As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtBlockDefinitions As System.Windows.Forms.TextBox
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtTextPaperSpace As System.Windows.Forms.TextBox
    Friend WithEvents txtTextModelSpace As System.Windows.Forms.TextBox
    Friend WithEvents txtBlockReferences As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtTextInBlocks As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnSettings As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents btnr As System.Windows.Forms.Button
    Friend WithEvents lblDatabase As System.Windows.Forms.Label
    Friend WithEvents txtDBPathAndFileName As System.Windows.Forms.TextBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents txtBackGround As System.Windows.Forms.TextBox
    Friend WithEvents HelpAndVersion1 As Base.HelpAndVersion
    Friend WithEvents txtLayers As System.Windows.Forms.TextBox
    Friend WithEvents lblLayers As System.Windows.Forms.Label
    Friend WithEvents LogButton1 As Base.LogButton
    Friend WithEvents Label8 As System.Windows.Forms.Label

End Class
