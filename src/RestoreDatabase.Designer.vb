<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RestoreDatabase
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RestoreDatabase))
        Me.cmdClose = New System.Windows.Forms.Button
        Me.txtPath = New System.Windows.Forms.TextBox
        Me.lblDbName = New System.Windows.Forms.Label
        Me.cmdSelectPath = New System.Windows.Forms.Button
        Me.cmdRestoreDB = New System.Windows.Forms.Button
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.AutoSize = True
        Me.cmdClose.BackColor = System.Drawing.Color.Transparent
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.FlatAppearance.BorderSize = 0
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.Color.Navy
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.Location = New System.Drawing.Point(255, 102)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(107, 74)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "Close"
        Me.cmdClose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'txtPath
        '
        Me.txtPath.BackColor = System.Drawing.Color.White
        Me.txtPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPath.Location = New System.Drawing.Point(29, 45)
        Me.txtPath.Multiline = True
        Me.txtPath.Name = "txtPath"
        Me.txtPath.ReadOnly = True
        Me.txtPath.Size = New System.Drawing.Size(344, 45)
        Me.txtPath.TabIndex = 16
        Me.txtPath.TabStop = False
        '
        'lblDbName
        '
        Me.lblDbName.BackColor = System.Drawing.Color.Transparent
        Me.lblDbName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDbName.ForeColor = System.Drawing.Color.Navy
        Me.lblDbName.Location = New System.Drawing.Point(30, 15)
        Me.lblDbName.Name = "lblDbName"
        Me.lblDbName.Size = New System.Drawing.Size(342, 27)
        Me.lblDbName.TabIndex = 15
        Me.lblDbName.Text = "DATABASE PATH"
        Me.lblDbName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdSelectPath
        '
        Me.cmdSelectPath.AutoSize = True
        Me.cmdSelectPath.BackColor = System.Drawing.Color.Transparent
        Me.cmdSelectPath.FlatAppearance.BorderSize = 0
        Me.cmdSelectPath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSelectPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSelectPath.ForeColor = System.Drawing.Color.Navy
        Me.cmdSelectPath.Image = CType(resources.GetObject("cmdSelectPath.Image"), System.Drawing.Image)
        Me.cmdSelectPath.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdSelectPath.Location = New System.Drawing.Point(39, 102)
        Me.cmdSelectPath.Name = "cmdSelectPath"
        Me.cmdSelectPath.Size = New System.Drawing.Size(97, 74)
        Me.cmdSelectPath.TabIndex = 0
        Me.cmdSelectPath.Text = "Select Path"
        Me.cmdSelectPath.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdSelectPath.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdSelectPath.UseVisualStyleBackColor = False
        '
        'cmdRestoreDB
        '
        Me.cmdRestoreDB.AutoSize = True
        Me.cmdRestoreDB.BackColor = System.Drawing.Color.Transparent
        Me.cmdRestoreDB.FlatAppearance.BorderSize = 0
        Me.cmdRestoreDB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdRestoreDB.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRestoreDB.ForeColor = System.Drawing.Color.Navy
        Me.cmdRestoreDB.Image = CType(resources.GetObject("cmdRestoreDB.Image"), System.Drawing.Image)
        Me.cmdRestoreDB.Location = New System.Drawing.Point(142, 102)
        Me.cmdRestoreDB.Name = "cmdRestoreDB"
        Me.cmdRestoreDB.Size = New System.Drawing.Size(110, 74)
        Me.cmdRestoreDB.TabIndex = 1
        Me.cmdRestoreDB.Text = "Restore Data"
        Me.cmdRestoreDB.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdRestoreDB.UseVisualStyleBackColor = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.BackColor = System.Drawing.Color.Azure
        Me.ProgressBar1.Location = New System.Drawing.Point(24, 193)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(363, 16)
        Me.ProgressBar1.TabIndex = 20
        '
        'Timer1
        '
        Me.Timer1.Interval = 10
        '
        'RestoreDatabase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(410, 223)
        Me.ControlBox = False
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.txtPath)
        Me.Controls.Add(Me.lblDbName)
        Me.Controls.Add(Me.cmdSelectPath)
        Me.Controls.Add(Me.cmdRestoreDB)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RestoreDatabase"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "RESTORE DATABASE"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents lblDbName As System.Windows.Forms.Label
    Friend WithEvents cmdSelectPath As System.Windows.Forms.Button
    Friend WithEvents cmdRestoreDB As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
