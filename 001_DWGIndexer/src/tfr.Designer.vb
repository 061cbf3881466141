<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class tfr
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblDaysLeft = New System.Windows.Forms.Label()
        Me.lblFirstUse = New System.Windows.Forms.Label()
        Me.lblUses = New System.Windows.Forms.Label()
        Me.lblHardwareId = New System.Windows.Forms.Label()
        Me.txtHardwareId = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblDaysLeft
        '
        Me.lblDaysLeft.AutoSize = True
        Me.lblDaysLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDaysLeft.Location = New System.Drawing.Point(12, 15)
        Me.lblDaysLeft.Name = "lblDaysLeft"
        Me.lblDaysLeft.TabIndex = 0
        '
        'lblFirstUse
        '
        Me.lblFirstUse.AutoSize = True
        Me.lblFirstUse.Location = New System.Drawing.Point(12, 40)
        Me.lblFirstUse.Name = "lblFirstUse"
        Me.lblFirstUse.TabIndex = 1
        '
        'lblUses
        '
        Me.lblUses.AutoSize = True
        Me.lblUses.Location = New System.Drawing.Point(12, 65)
        Me.lblUses.Name = "lblUses"
        Me.lblUses.TabIndex = 2
        '
        'lblHardwareId
        '
        Me.lblHardwareId.AutoSize = True
        Me.lblHardwareId.Location = New System.Drawing.Point(12, 95)
        Me.lblHardwareId.Name = "lblHardwareId"
        Me.lblHardwareId.TabIndex = 3
        Me.lblHardwareId.Text = "HardwareId to quote when registering:"
        '
        'txtHardwareId
        '
        Me.txtHardwareId.Location = New System.Drawing.Point(15, 113)
        Me.txtHardwareId.Name = "txtHardwareId"
        Me.txtHardwareId.ReadOnly = True
        Me.txtHardwareId.Size = New System.Drawing.Size(290, 20)
        Me.txtHardwareId.TabIndex = 4
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(230, 145)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'tfr
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(320, 180)
        Me.Controls.Add(Me.lblDaysLeft)
        Me.Controls.Add(Me.lblFirstUse)
        Me.Controls.Add(Me.lblUses)
        Me.Controls.Add(Me.lblHardwareId)
        Me.Controls.Add(Me.txtHardwareId)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "tfr"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Trial"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDaysLeft As System.Windows.Forms.Label
    Friend WithEvents lblFirstUse As System.Windows.Forms.Label
    Friend WithEvents lblUses As System.Windows.Forms.Label
    Friend WithEvents lblHardwareId As System.Windows.Forms.Label
    Friend WithEvents txtHardwareId As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
