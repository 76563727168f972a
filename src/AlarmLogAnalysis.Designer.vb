<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AlarmLogAnalysis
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AlarmLogAnalysis))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.Label5 = New System.Windows.Forms.Label
        Me.qsrEquipmentName = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.qsrReportToDate = New System.Windows.Forms.DateTimePicker
        Me.Label1 = New System.Windows.Forms.Label
        Me.qsrReportFromDate = New System.Windows.Forms.DateTimePicker
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpMain = New System.Windows.Forms.GroupBox
        Me.cmdDeleteLog = New System.Windows.Forms.Button
        Me.cmdSave = New System.Windows.Forms.Button
        Me.btnExcel = New System.Windows.Forms.Button
        Me.hdnEquipmentTypeGroup = New System.Windows.Forms.TextBox
        Me.hdnParameterNo = New System.Windows.Forms.TextBox
        Me.hdnVersion = New System.Windows.Forms.TextBox
        Me.qsrDuration = New System.Windows.Forms.TextBox
        Me.qsrChannel = New System.Windows.Forms.TextBox
        Me.cmdClose = New System.Windows.Forms.Button
        Me.qsrFilterParameter = New System.Windows.Forms.TextBox
        Me.grdGrid = New System.Windows.Forms.DataGridView
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Label11 = New System.Windows.Forms.Label
        Me.lblExporting = New System.Windows.Forms.Label
        Me.PictureLoading = New System.Windows.Forms.PictureBox
        Me.grpMain.SuspendLayout()
        CType(Me.grdGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureLoading, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(14, 58)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(112, 16)
        Me.Label5.TabIndex = 103
        Me.Label5.Text = "Equipment Name"
        '
        'qsrEquipmentName
        '
        Me.qsrEquipmentName.Cursor = System.Windows.Forms.Cursors.Hand
        Me.qsrEquipmentName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.qsrEquipmentName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.qsrEquipmentName.FormattingEnabled = True
        Me.qsrEquipmentName.Location = New System.Drawing.Point(132, 55)
        Me.qsrEquipmentName.Name = "qsrEquipmentName"
        Me.qsrEquipmentName.Size = New System.Drawing.Size(255, 24)
        Me.qsrEquipmentName.TabIndex = 7
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(423, 29)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 16)
        Me.Label2.TabIndex = 120
        Me.Label2.Text = "To Date"
        '
        'qsrReportToDate
        '
        Me.qsrReportToDate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.qsrReportToDate.CustomFormat = "dd/MM/yyyy HH:mm"
        Me.qsrReportToDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.qsrReportToDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.qsrReportToDate.Location = New System.Drawing.Point(529, 21)
        Me.qsrReportToDate.Name = "qsrReportToDate"
        Me.qsrReportToDate.Size = New System.Drawing.Size(125, 22)
        Me.qsrReportToDate.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(23, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 16)
        Me.Label1.TabIndex = 117
        Me.Label1.Text = "From Date"
        '
        'qsrReportFromDate
        '
        Me.qsrReportFromDate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.qsrReportFromDate.CustomFormat = "dd/MM/yyyy HH:mm"
        Me.qsrReportFromDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.qsrReportFromDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.qsrReportFromDate.Location = New System.Drawing.Point(132, 27)
        Me.qsrReportFromDate.Name = "qsrReportFromDate"
        Me.qsrReportFromDate.Size = New System.Drawing.Size(126, 22)
        Me.qsrReportFromDate.TabIndex = 0
        '
        'grpMain
        '
        Me.grpMain.Controls.Add(Me.cmdDeleteLog)
        Me.grpMain.Controls.Add(Me.cmdSave)
        Me.grpMain.Controls.Add(Me.btnExcel)
        Me.grpMain.Controls.Add(Me.hdnEquipmentTypeGroup)
        Me.grpMain.Controls.Add(Me.hdnParameterNo)
        Me.grpMain.Controls.Add(Me.hdnVersion)
        Me.grpMain.Controls.Add(Me.qsrDuration)
        Me.grpMain.Controls.Add(Me.qsrChannel)
        Me.grpMain.Controls.Add(Me.cmdClose)
        Me.grpMain.Controls.Add(Me.qsrFilterParameter)
        Me.grpMain.Controls.Add(Me.Label2)
        Me.grpMain.Controls.Add(Me.qsrEquipmentName)
        Me.grpMain.Controls.Add(Me.Label5)
        Me.grpMain.Controls.Add(Me.qsrReportFromDate)
        Me.grpMain.Controls.Add(Me.Label1)
        Me.grpMain.Controls.Add(Me.qsrReportToDate)
        Me.grpMain.Location = New System.Drawing.Point(12, 12)
        Me.grpMain.Name = "grpMain"
        Me.grpMain.Size = New System.Drawing.Size(843, 173)
        Me.grpMain.TabIndex = 119
        Me.grpMain.TabStop = False
        Me.grpMain.Text = "ALARM LOG ANALYSIS"
        '
        'cmdDeleteLog
        '
        Me.cmdDeleteLog.BackColor = System.Drawing.Color.Transparent
        Me.cmdDeleteLog.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdDeleteLog.FlatAppearance.BorderSize = 0
        Me.cmdDeleteLog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdDeleteLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDeleteLog.ForeColor = System.Drawing.Color.Black
        Me.cmdDeleteLog.Image = CType(resources.GetObject("cmdDeleteLog.Image"), System.Drawing.Image)
        Me.cmdDeleteLog.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdDeleteLog.Location = New System.Drawing.Point(396, 104)
        Me.cmdDeleteLog.Name = "cmdDeleteLog"
        Me.cmdDeleteLog.Size = New System.Drawing.Size(138, 40)
        Me.cmdDeleteLog.TabIndex = 143
        Me.cmdDeleteLog.Text = "Delete Log"
        Me.cmdDeleteLog.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdDeleteLog.UseVisualStyleBackColor = False
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.Color.Transparent
        Me.cmdSave.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdSave.FlatAppearance.BorderSize = 0
        Me.cmdSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSave.ForeColor = System.Drawing.Color.Black
        Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdSave.Location = New System.Drawing.Point(258, 104)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(138, 40)
        Me.cmdSave.TabIndex = 142
        Me.cmdSave.Text = "Import Log"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSave.UseVisualStyleBackColor = False
        '
        'btnExcel
        '
        Me.btnExcel.BackColor = System.Drawing.Color.Transparent
        Me.btnExcel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnExcel.FlatAppearance.BorderSize = 0
        Me.btnExcel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExcel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExcel.ForeColor = System.Drawing.Color.Black
        Me.btnExcel.Image = CType(resources.GetObject("btnExcel.Image"), System.Drawing.Image)
        Me.btnExcel.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnExcel.Location = New System.Drawing.Point(132, 104)
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(126, 40)
        Me.btnExcel.TabIndex = 141
        Me.btnExcel.Text = "Export Log"
        Me.btnExcel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnExcel.UseVisualStyleBackColor = False
        '
        'hdnEquipmentTypeGroup
        '
        Me.hdnEquipmentTypeGroup.Location = New System.Drawing.Point(808, 147)
        Me.hdnEquipmentTypeGroup.Name = "hdnEquipmentTypeGroup"
        Me.hdnEquipmentTypeGroup.Size = New System.Drawing.Size(24, 20)
        Me.hdnEquipmentTypeGroup.TabIndex = 128
        Me.hdnEquipmentTypeGroup.Visible = False
        '
        'hdnParameterNo
        '
        Me.hdnParameterNo.Location = New System.Drawing.Point(808, 121)
        Me.hdnParameterNo.Name = "hdnParameterNo"
        Me.hdnParameterNo.Size = New System.Drawing.Size(25, 20)
        Me.hdnParameterNo.TabIndex = 129
        Me.hdnParameterNo.Visible = False
        '
        'hdnVersion
        '
        Me.hdnVersion.Location = New System.Drawing.Point(808, 97)
        Me.hdnVersion.Name = "hdnVersion"
        Me.hdnVersion.Size = New System.Drawing.Size(28, 20)
        Me.hdnVersion.TabIndex = 130
        Me.hdnVersion.Visible = False
        '
        'qsrDuration
        '
        Me.qsrDuration.Location = New System.Drawing.Point(809, 45)
        Me.qsrDuration.Name = "qsrDuration"
        Me.qsrDuration.Size = New System.Drawing.Size(27, 20)
        Me.qsrDuration.TabIndex = 127
        Me.qsrDuration.Text = "0"
        Me.qsrDuration.Visible = False
        '
        'qsrChannel
        '
        Me.qsrChannel.Location = New System.Drawing.Point(808, 71)
        Me.qsrChannel.Name = "qsrChannel"
        Me.qsrChannel.Size = New System.Drawing.Size(28, 20)
        Me.qsrChannel.TabIndex = 123
        Me.qsrChannel.Visible = False
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.Color.Transparent
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdClose.FlatAppearance.BorderSize = 0
        Me.cmdClose.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.cmdClose.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.Color.Black
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdClose.Location = New System.Drawing.Point(534, 101)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(94, 46)
        Me.cmdClose.TabIndex = 12
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'qsrFilterParameter
        '
        Me.qsrFilterParameter.Location = New System.Drawing.Point(809, 19)
        Me.qsrFilterParameter.Name = "qsrFilterParameter"
        Me.qsrFilterParameter.Size = New System.Drawing.Size(28, 20)
        Me.qsrFilterParameter.TabIndex = 122
        Me.qsrFilterParameter.Visible = False
        '
        'grdGrid
        '
        Me.grdGrid.AllowUserToAddRows = False
        Me.grdGrid.AllowUserToDeleteRows = False
        Me.grdGrid.AllowUserToResizeColumns = False
        Me.grdGrid.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grdGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.grdGrid.ColumnHeadersHeight = 25
        Me.grdGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.grdGrid.Cursor = System.Windows.Forms.Cursors.Hand
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.grdGrid.Location = New System.Drawing.Point(12, 207)
        Me.grdGrid.MultiSelect = False
        Me.grdGrid.Name = "grdGrid"
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grdGrid.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.grdGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdGrid.Size = New System.Drawing.Size(842, 445)
        Me.grdGrid.TabIndex = 120
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(12, 188)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(241, 16)
        Me.Label11.TabIndex = 121
        Me.Label11.Text = "Alarm logs which are not imported"
        '
        'lblExporting
        '
        Me.lblExporting.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExporting.Location = New System.Drawing.Point(291, 188)
        Me.lblExporting.Name = "lblExporting"
        Me.lblExporting.Size = New System.Drawing.Size(297, 16)
        Me.lblExporting.TabIndex = 140
        Me.lblExporting.Text = "lbl"
        Me.lblExporting.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblExporting.Visible = False
        '
        'PictureLoading
        '
        Me.PictureLoading.BackColor = System.Drawing.Color.Transparent
        Me.PictureLoading.Image = CType(resources.GetObject("PictureLoading.Image"), System.Drawing.Image)
        Me.PictureLoading.Location = New System.Drawing.Point(277, 207)
        Me.PictureLoading.Name = "PictureLoading"
        Me.PictureLoading.Size = New System.Drawing.Size(320, 246)
        Me.PictureLoading.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureLoading.TabIndex = 122
        Me.PictureLoading.TabStop = False
        Me.PictureLoading.Visible = False
        '
        'AlarmLogAnalysis
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(866, 664)
        Me.Controls.Add(Me.lblExporting)
        Me.Controls.Add(Me.PictureLoading)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.grdGrid)
        Me.Controls.Add(Me.grpMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AlarmLogAnalysis"
        Me.Padding = New System.Windows.Forms.Padding(9)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ALARM LOG ANALYSIS"
        Me.grpMain.ResumeLayout(False)
        Me.grpMain.PerformLayout()
        CType(Me.grdGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureLoading, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents qsrReportToDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents qsrReportFromDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents grpMain As System.Windows.Forms.GroupBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents qsrChannel As System.Windows.Forms.TextBox
    Public WithEvents qsrEquipmentName As System.Windows.Forms.ComboBox
    Friend WithEvents qsrFilterParameter As System.Windows.Forms.TextBox
    Friend WithEvents qsrDuration As System.Windows.Forms.TextBox
    Friend WithEvents hdnEquipmentTypeGroup As System.Windows.Forms.TextBox
    Friend WithEvents hdnParameterNo As System.Windows.Forms.TextBox
    Friend WithEvents hdnVersion As System.Windows.Forms.TextBox
    Friend WithEvents grdGrid As System.Windows.Forms.DataGridView
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblExporting As System.Windows.Forms.Label
    Friend WithEvents PictureLoading As System.Windows.Forms.PictureBox
    Friend WithEvents cmdDeleteLog As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents btnExcel As System.Windows.Forms.Button
End Class
