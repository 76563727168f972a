''' <summary>
''' Job 1: the start, the server form that writes Server.ini, and its first-run restore.
''' </summary>
Public Class StartTests
    Implements IDisposable

    Private ReadOnly strIniFile As String = Path.Combine(AppFolder, "Server.ini")

    <Fact>
    Public Sub AUsableServerIniOpensTheLogin()
        TestServer.Start()
        StartProgram()
        Assert.NotNull(WaitForForm("LoginForm"))
    End Sub

    <Fact>
    Public Sub WithoutServerIniTheServerFormRefusesABlankServerName()
        ' Without Server.ini the start opens the server form; a blank name is refused, and no file
        ' is written.
        File.Delete(strIniFile)
        StartProgram()
        Dim frmServer As Form = WaitForForm("frmDSN")
        OnUi(Sub() Control(Of ComboBox)(frmServer, "cmbServerName").Text = "")

        Assert.Equal({"SERVER NAME CAN NOT BE BLANK."}, Click(frmServer, "btnOk"))
        Assert.False(File.Exists(strIniFile))
    End Sub

    <Fact>
    Public Sub TheServerFormWritesServerIniEvenWhenTheServerRefuses()
        TestServer.Start()
        File.Delete(strIniFile)
        StartProgram()
        Dim frmServer As Form = WaitForForm("frmDSN")
        OnUi(Sub()
                 Control(Of ComboBox)(frmServer, "cmbServerName").Text = TestServer.ServerName
                 ' A wrong sa password makes the connection fail, yet the first four lines, for
                 ' server, database, user and password, are still written.
                 Control(Of TextBox)(frmServer, "txtPwd").Text = "wrong"
             End Sub)

        Assert.Equal({"CAN NOT CONNECT TO DATABASE"}, Click(frmServer, "btnOk"))
        Assert.Equal({TestServer.ServerName, "ICDAS2_1", "sa", "wrong"}, File.ReadAllLines(strIniFile).Take(4))
    End Sub

    ''' <summary>
    ''' The restore step restores the working database from its backup in the program folder only
    ''' while the server lacks it.
    ''' </summary>
    <Fact>
    Public Sub TheRestoreStepRestoresAMissingWorkingDatabaseFromItsBackup()
        TestServer.Start()
        Dim strBackup As String = Path.Combine(AppFolder, "ICDAS2_1.bak")
        ' The marker row, backed up into the program folder, proves after the drop that the
        ' restored database came from this backup.
        TestServer.Execute("ICDAS2_1", "INSERT INTO ApplicationSetup (CompanyName) VALUES ('From the backup')")
        TestServer.Execute("master", "BACKUP DATABASE [ICDAS2_1] TO DISK = @File", New SqlParameter("@File", strBackup))

        ' DropDatabase retries while pooled connections keep the database in use.
        TestServer.DropDatabase("ICDAS2_1")
        File.Delete(strIniFile)
        StartProgram()
        Dim frmServer As Form = WaitForForm("frmDSN")
        OnUi(Sub()
                 Control(Of ComboBox)(frmServer, "cmbServerName").Text = TestServer.ServerName
                 Control(Of TextBox)(frmServer, "txtPwd").Text = TestServer.Password
             End Sub)

        ' The button is hidden; frmDSN_Load calls its handler for an ITHERM server.
        Assert.Equal({"DATABASE HAS BEEN SUCCESSFULLY RESOTORED."}, CallHandler(frmServer, "btnRestore_Click"))
        Assert.Equal("From the backup", TestServer.Query("ICDAS2_1", "SELECT CompanyName FROM ApplicationSetup").Rows(0)(0))
        ' Once the working database exists, the restore step does nothing and shows no message.
        Assert.Empty(CallHandler(frmServer, "btnRestore_Click"))

        ' The backup is deleted so that it does not stay in the shared program folder.
        File.Delete(strBackup)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeForms()
    End Sub
End Class
