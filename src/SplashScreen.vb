''' <summary>
''' The main form that My.MyApplication starts. It stays hidden and opens the login when Server.ini
''' connects, or the server form when it does not. The program ends when this form closes.
''' </summary>
Public NotInheritable Class SplashScreen

    Private Sub SplashScreen_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Hide()
        If ConnectDatbase(Nothing) = True Then
            LoginForm.Show()
        Else
            frmDSN.Show()
        End If
    End Sub

End Class
