' Login screen for the application. It fills the primary screen, removes the window's close
' command and checks the typed name and password against stored credentials. It does this by
' encrypting both entries and comparing them with the stored strings. On success it disposes
' itself and shows MDIParent1, while the Close button or any form close ends the whole process.
' Pressing Enter moves focus from name to password to the login button.
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports DatabaseManagementApp.modProjectRelatedFunction

Public Class LoginForm
    Private Conn As SqlConnection
    Private g As Graphics
    Private Sub LoginForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        txtLoginName.Focus()
        ' Called before strApplicationName is read for the title and label below.
        GetApplicationSetup()
        DoubleBuffered = True
        Me.Top = 0
        Me.Left = 0
        Me.Width = Screen.PrimaryScreen.Bounds.Width
        Me.Height = Screen.PrimaryScreen.Bounds.Height
        Me.Text = strApplicationName.ToString.ToUpper + " LOGIN "
        Try
            ' Removing SC_CLOSE from the system menu disables the title-bar close button; any
            ' failure here is swallowed by the empty Catch.
            apiRemoveMenu(apiGetSystemMenu(Me.Handle.ToInt32, 0), SC_CLOSE, MF_BYCOMMAND)
            lblApplicationName.Text = strApplicationName
            txtLoginName.Focus()
            strFomrName = "LoginForm"
            Me.DoubleBuffered = True
        Catch ex As Exception
        End Try
        Me.MaximizeBox = False
        Me.MinimizeBox = False
    End Sub
    Private Sub cmdLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLogin.Click
        Try
            If Trim(txtLoginName.Text) = "" Then
                MsgBox("PLEASE ENTER LOGIN NAME.".ToUpper, MsgBoxStyle.Information)
                txtLoginName.Focus()
                Exit Sub
            End If
            If Trim(txtUserPassword.Text) = "" Then
                MsgBox("PLEASE ENTER LOGIN PASSWORD.".ToUpper, MsgBoxStyle.Information)
                txtUserPassword.Focus()
                Exit Sub
            End If
            gblLoginName = txtLoginName.Text
            ' The entries are encrypted and compared against the stored strings, so the stored
            ' values must be in the same encrypted form.
            If clsCryptography.Encrypt(txtLoginName.Text) = strApplicationUserName And clsCryptography.Encrypt(txtUserPassword.Text) = strApplicationPassword Then
                ' The login form is disposed rather than hidden, then the default instance of
                ' MDIParent1 is shown.
                Me.Dispose()
                MDIParent1.Show()
            Else
                MsgBox("Invalid Login Name or Password !...", MsgBoxStyle.Information)
            End If
        Catch ex As Exception
            If Conn IsNot Nothing Then Conn.Close()
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            End
        Catch ex As Exception
            Conn.Close()
        End Try
    End Sub
    Private Sub txtUserName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLoginName.KeyPress
        ' Enter arrives as character 13, which equals Keys.Enter, so it acts like Tab here.
        If Asc(e.KeyChar) = Keys.Enter Then
            txtUserPassword.Focus()
        End If
    End Sub

    Private Sub txtUserName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLoginName.TextChanged
    End Sub
    Public aTimer As System.Timers.Timer
    Private Sub txtPassword_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtUserPassword.KeyPress
        If Asc(e.KeyChar) = Keys.Enter Then
            cmdLogin.Focus()
        End If
    End Sub
    Private Sub LoginForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        End
    End Sub
    Private Sub pnlLogin_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlLogin.Paint
        g = e.Graphics
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Me.SuspendLayout()
        ' Recentres the panel on each paint. With a 1920x1080 form and a 400x300 panel, x =
        ' 960-200 = 760 and y = 540-50-150 = 340, so the panel sits centred and raised by 50
        ' pixels.
        pnlLogin.Location = New Point(CInt(Me.Width / 2 - pnlLogin.Width / 2), CInt(Me.Height / 2 - 50 - pnlLogin.Height / 2))
        Me.ResumeLayout()
    End Sub
End Class
