<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoginForm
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
    Friend WithEvents txtLoginName As System.Windows.Forms.TextBox
    Friend WithEvents txtUserPassword As System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoginForm))
        Me.txtLoginName = New System.Windows.Forms.TextBox()
        Me.txtUserPassword = New System.Windows.Forms.TextBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdLogin = New System.Windows.Forms.Button()
        Me.pnlLogin = New System.Windows.Forms.Panel()
        Me.lblApplicationName = New System.Windows.Forms.Label()
        Me.pnlLogin.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtLoginName
        '
        Me.txtLoginName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtLoginName, "txtLoginName")
        Me.txtLoginName.Name = "txtLoginName"
        '
        'txtUserPassword
        '
        Me.txtUserPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtUserPassword, "txtUserPassword")
        Me.txtUserPassword.Name = "txtUserPassword"
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.Color.Transparent
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdClose.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.ForeColor = System.Drawing.Color.White
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'cmdLogin
        '
        Me.cmdLogin.BackColor = System.Drawing.Color.Transparent
        Me.cmdLogin.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdLogin.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.cmdLogin, "cmdLogin")
        Me.cmdLogin.ForeColor = System.Drawing.Color.White
        Me.cmdLogin.Name = "cmdLogin"
        Me.cmdLogin.UseVisualStyleBackColor = False
        '
        'pnlLogin
        '
        Me.pnlLogin.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.pnlLogin, "pnlLogin")
        Me.pnlLogin.Controls.Add(Me.lblApplicationName)
        Me.pnlLogin.Controls.Add(Me.txtLoginName)
        Me.pnlLogin.Controls.Add(Me.cmdClose)
        Me.pnlLogin.Controls.Add(Me.cmdLogin)
        Me.pnlLogin.Controls.Add(Me.txtUserPassword)
        Me.pnlLogin.Name = "pnlLogin"
        '
        'lblApplicationName
        '
        Me.lblApplicationName.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblApplicationName, "lblApplicationName")
        Me.lblApplicationName.ForeColor = System.Drawing.Color.White
        Me.lblApplicationName.Name = "lblApplicationName"
        '
        'LoginForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.pnlLogin)
        Me.Name = "LoginForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.pnlLogin.ResumeLayout(False)
        Me.pnlLogin.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdLogin As System.Windows.Forms.Button
    Friend WithEvents pnlLogin As System.Windows.Forms.Panel
    Friend WithEvents lblApplicationName As System.Windows.Forms.Label
End Class
