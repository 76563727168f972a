''' <summary>
''' Job 1: the start, and the server form that writes Server.ini.
''' </summary>
Public Class StartTests
    Implements IDisposable

    Private ReadOnly strIniFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Server.ini")

    <Fact>
    Public Sub WithoutServerIniTheStartShowsTheServerFormWhichRefusesABlankServerName()
        File.Delete(strIniFile)
        OnUi(Sub() Call New SplashScreen().Show())
        Dim frmServer As Form = WaitForForm("frmDSN")
        OnUi(Sub() Control(Of ComboBox)(frmServer, "cmbServerName").Text = "")

        Assert.Equal({"SERVER NAME CAN NOT BE BLANK."}, Click(frmServer, "btnOk"))
        Assert.False(File.Exists(strIniFile))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeForms()
    End Sub
End Class
