''' <summary>
''' Job 3: Copy Groups and Departments, from the working database into the archive.
''' </summary>
Public Class CopyGroupsTests
    Implements IDisposable

    ''' <summary>
    ''' UserId is not among these columns, so the 1001 that the first test reads from the archive's
    ''' BranchMaster is not taken from the source row.
    ''' </summary>
    Private Const BranchColumns As String = "INSERT INTO BranchMaster (BranchName, BusinessUnitId, HeaderNote, FooterNote, ArchiveMonth, EmailAlertDelay, EmailSystem, EmailTime, EmailAddress, SupervisorEmailAddress, SMSAlertDelay, SMSSystem, MobileUserName, ArchiveEmailReminderDate) VALUES "

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from one business unit and
    ''' one branch named Stores in ICDAS2_1, after the server has been started.
    ''' </summary>
    Public Sub New()
        TestServer.Start()
        TestServer.Execute("ICDAS2_1", "INSERT INTO BusinessUnit (CompanyId, BusinessUnitName, UserId, ActivationKey, ServiceRestart) VALUES (1, 'Plant A', 7, ' KEY-1 ', 1)")
        TestServer.Execute("ICDAS2_1", BranchColumns & "('Stores', 1, 'Head', 'Foot', 6, 5, 1, '2026-12-01 08:30:00', 'a@b.com', 's@b.com', 10, 0, 'Ops', '2026-12-31 00:00:00')")
    End Sub

    <Fact>
    Public Sub GroupsAndDepartmentsLandInTheArchive()
        Assert.Equal({"Group and Department copied successfully."}, ClickMenu(LogIn(), "CopyGroupsAndDepartmentsToolStripMenuItem"))

        Dim drUnit As DataRow = TestServer.Query("ICDAS2_1_Archive", "SELECT BusinessUnitName, ActivationKey, SoftKey, CompanyId, UserId, ServiceRestart FROM BusinessUnit").Rows.Cast(Of DataRow)().Single()
        ' The expected row shows what the copy changes: ' KEY-1 ' arrives trimmed as KEY-1,
        ' SoftKey reads 0 though the source gave none, and ServiceRestart written as 1 reads True,
        ' while CompanyId 1 and UserId 7 pass unchanged.
        Assert.Equal({"Plant A", "KEY-1", "0", "1", "7", "True"}, drUnit.ItemArray.Select(Function(v) v.ToString()))
        Dim drBranch As DataRow = TestServer.Query("ICDAS2_1_Archive", "SELECT BranchName, BusinessUnitId, EmailTime, ArchiveEmailReminderDate, EmailSystem, UserId FROM BranchMaster").Rows.Cast(Of DataRow)().Single()
        Assert.Equal("Stores", drBranch("BranchName"))
        Assert.Equal(1, drBranch("BusinessUnitId"))
        ' EmailTime was written as text and must come back as a Date; EmailSystem, written as 1,
        ' must come back as the Boolean True in the next assertions.
        Assert.Equal(New Date(2026, 12, 1, 8, 30, 0), drBranch("EmailTime"))
        Assert.Equal(New Date(2026, 12, 31), drBranch("ArchiveEmailReminderDate"))
        Assert.Equal(True, drBranch("EmailSystem"))
        Assert.Equal(1001L, drBranch("UserId"))
    End Sub

    ''' <summary>
    ''' No transaction: the branches before the one without an EmailTime stay copied.
    ''' </summary>
    <Fact>
    Public Sub ABranchWithoutEmailTimeStopsTheCopyWithTheErrorsMessage()
        ' Lab is added after Stores, so the test expects Stores to be copied before Lab's NULL
        ' EmailTime stops the copy, with that error's text as the only message shown.
        TestServer.Execute("ICDAS2_1", BranchColumns & "('Lab', 1, '', '', 6, 5, 1, NULL, '', '', 10, 0, '', '2026-12-31 00:00:00')")

        Assert.Equal({"Object cannot be cast from DBNull to other types."}, ClickMenu(LogIn(), "CopyGroupsAndDepartmentsToolStripMenuItem"))
        Assert.Equal({"Stores"}, TestServer.Query("ICDAS2_1_Archive", "SELECT BranchName FROM BranchMaster").Rows.Cast(Of DataRow)().Select(Function(r) r(0)))
    End Sub

    <Fact>
    Public Sub EmptySourcesCopyNothingAndSaySo()
        ' With both source tables emptied, the copy must still report success and leave the
        ' archive's BranchMaster without rows.
        TestServer.Execute("ICDAS2_1", "DELETE FROM BranchMaster")
        TestServer.Execute("ICDAS2_1", "DELETE FROM BusinessUnit")

        Assert.Equal({"Group and Department copied successfully."}, ClickMenu(LogIn(), "CopyGroupsAndDepartmentsToolStripMenuItem"))
        Assert.Empty(TestServer.Query("ICDAS2_1_Archive", "SELECT BranchName FROM BranchMaster").Rows)
    End Sub

    ''' <summary>
    ''' xUnit calls this on each test's instance once that test ends, so DisposeForms runs after
    ''' every test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeForms()
    End Sub
End Class
