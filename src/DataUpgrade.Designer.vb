<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataUpgrade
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataUpgrade))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmbDepartment = New System.Windows.Forms.ComboBox()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.bgWorker = New System.ComponentModel.BackgroundWorker()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtDepartmentPrefix = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnImportUser = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbEquipment = New System.Windows.Forms.ComboBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.bgWorker_User = New System.ComponentModel.BackgroundWorker()
        Me.txtActivityLog = New System.Windows.Forms.RichTextBox()
        Me.lblActivitylog = New System.Windows.Forms.Label()
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar()
        Me.btnExportPDF = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'CmbDepartment
        '
        Me.CmbDepartment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDepartment.FormattingEnabled = True
        resources.ApplyResources(Me.CmbDepartment, "CmbDepartment")
        Me.CmbDepartment.Name = "CmbDepartment"
        '
        'btnImport
        '
        resources.ApplyResources(Me.btnImport, "btnImport")
        Me.btnImport.BackColor = System.Drawing.Color.Transparent
        Me.btnImport.FlatAppearance.BorderSize = 0
        Me.btnImport.ForeColor = System.Drawing.Color.Navy
        Me.btnImport.Name = "btnImport"
        Me.btnImport.UseVisualStyleBackColor = False
        '
        'lblStatus
        '
        resources.ApplyResources(Me.lblStatus, "lblStatus")
        Me.lblStatus.Name = "lblStatus"
        '
        'bgWorker
        '
        Me.bgWorker.WorkerReportsProgress = True
        Me.bgWorker.WorkerSupportsCancellation = True
        '
        'ProgressBar1
        '
        resources.ApplyResources(Me.ProgressBar1, "ProgressBar1")
        Me.ProgressBar1.Name = "ProgressBar1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtDepartmentPrefix)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.btnImportUser)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.cmbEquipment)
        Me.GroupBox1.Controls.Add(Me.cmdClose)
        Me.GroupBox1.Controls.Add(Me.btnImport)
        Me.GroupBox1.Controls.Add(Me.CmbDepartment)
        Me.GroupBox1.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'txtDepartmentPrefix
        '
        resources.ApplyResources(Me.txtDepartmentPrefix, "txtDepartmentPrefix")
        Me.txtDepartmentPrefix.Name = "txtDepartmentPrefix"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'btnImportUser
        '
        Me.btnImportUser.BackColor = System.Drawing.Color.Transparent
        Me.btnImportUser.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnImportUser, "btnImportUser")
        Me.btnImportUser.ForeColor = System.Drawing.Color.Navy
        Me.btnImportUser.Name = "btnImportUser"
        Me.btnImportUser.UseVisualStyleBackColor = False
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'cmbEquipment
        '
        Me.cmbEquipment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEquipment.FormattingEnabled = True
        resources.ApplyResources(Me.cmbEquipment, "cmbEquipment")
        Me.cmbEquipment.Name = "cmbEquipment"
        '
        'cmdClose
        '
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.BackColor = System.Drawing.Color.Transparent
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.FlatAppearance.BorderSize = 0
        Me.cmdClose.ForeColor = System.Drawing.Color.Navy
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'bgWorker_User
        '
        Me.bgWorker_User.WorkerReportsProgress = True
        Me.bgWorker_User.WorkerSupportsCancellation = True
        '
        'txtActivityLog
        '
        resources.ApplyResources(Me.txtActivityLog, "txtActivityLog")
        Me.txtActivityLog.Name = "txtActivityLog"
        '
        'lblActivitylog
        '
        resources.ApplyResources(Me.lblActivitylog, "lblActivitylog")
        Me.lblActivitylog.Name = "lblActivitylog"
        '
        'ProgressBar2
        '
        resources.ApplyResources(Me.ProgressBar2, "ProgressBar2")
        Me.ProgressBar2.Name = "ProgressBar2"
        '
        'btnExportPDF
        '
        resources.ApplyResources(Me.btnExportPDF, "btnExportPDF")
        Me.btnExportPDF.Name = "btnExportPDF"
        Me.btnExportPDF.UseVisualStyleBackColor = True
        '
        'DataUpgrade
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ControlBox = False
        Me.Controls.Add(Me.btnExportPDF)
        Me.Controls.Add(Me.ProgressBar2)
        Me.Controls.Add(Me.lblActivitylog)
        Me.Controls.Add(Me.txtActivityLog)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.lblStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DataUpgrade"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CmbDepartment As System.Windows.Forms.ComboBox
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents bgWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbEquipment As System.Windows.Forms.ComboBox
    Friend WithEvents btnImportUser As System.Windows.Forms.Button
    Friend WithEvents bgWorker_User As System.ComponentModel.BackgroundWorker
    Friend WithEvents txtActivityLog As System.Windows.Forms.RichTextBox
    Friend WithEvents lblActivitylog As System.Windows.Forms.Label
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents txtDepartmentPrefix As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnExportPDF As System.Windows.Forms.Button
End Class
