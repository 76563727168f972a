''' <summary>
''' Job 4: Restore Database, a .bak into ICDAS2_1_Restore.
''' </summary>
Public Class RestoreTests
    Implements IDisposable

    Private ReadOnly strBackup As String
    Private ReadOnly frmRestore As Form

    Public Sub New()
        TestServer.Start()
        strBackup = OldVersionBackup()
        ClickMenu(LogIn(), "MenuRestoreDB")
        frmRestore = WaitForForm("RestoreDatabase")
    End Sub

    Private Function Restore(ByVal strPath As String) As List(Of String)
        OnUi(Sub() Control(Of TextBox)(frmRestore, "txtPath").Text = strPath)
        Dim lstMessages As List(Of String) = Click(frmRestore, "cmdRestoreDB")
        ' The restore runs on the form's timer; its buttons stay off until it ends.
        lstMessages.AddRange(AnswerUntil(Function(l) frmRestore.IsDisposed OrElse OnUi(Function() Control(Of Button)(frmRestore, "cmdRestoreDB").Enabled)))
        Return lstMessages
    End Function

    <Fact>
    Public Sub ABackupRestoresIntoANewRestoreDatabase()
        Assert.Equal({"Database restoration completed !", "DATABASE HAS BEEN SUCCESSFULLY RESOTORED."}, Restore(strBackup))
        Assert.Equal(3, TestServer.Query("ICDAS2_1_Restore", "SELECT COUNT(*) FROM UserMaster").Rows(0)(0))
    End Sub

    ''' <summary>
    ''' Over a restore database that is there and in use: its sessions are killed and its contents
    ''' replaced.
    ''' </summary>
    <Fact>
    Public Sub ASecondRestoreReplacesTheContentsAfterKillingItsSessions()
        Assert.Equal({"PLEASE SELECT BACKUP PATH."}, Restore(""))
        TestServer.Execute("master", "RESTORE DATABASE [ICDAS2_1_Restore] FROM DISK = @File", New SqlParameter("@File", strBackup))
        TestServer.Execute("ICDAS2_1_Restore", "DELETE FROM UserMaster")

        Assert.Equal({"DATABASE HAS BEEN SUCCESSFULLY RESOTORED."}, Restore(strBackup))
        Assert.Equal(3, TestServer.Query("ICDAS2_1_Restore", "SELECT COUNT(*) FROM UserMaster").Rows(0)(0))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeForms()
    End Sub
End Class
