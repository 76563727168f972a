''' <summary>
''' Job 8: Revert Database removes what the upgrade wrote to the archive, for a department or one
''' equipment.
''' </summary>
Public Class RevertTests
    Implements IDisposable

    Private ReadOnly frmRevert As Form

    ''' <summary>
    ''' Each test starts from the same archive: PrepareUpgrade adds the Stores department and the
    ''' upgrade import fills it. After that, equipment 1001 counts 11 rows and 1002 counts 8, as the
    ''' No test and the equipment revert check.
    ''' </summary>
    Public Sub New()
        TestServer.Start()
        TestServer.PrepareUpgrade()
        ' Relative paths then resolve to the program folder, where the department revert's
        ' DataLog.txt is read.
        Environment.CurrentDirectory = AppFolder
        Dim frmMain As Form = LogIn()
        UpgradeForm.ImportDepartment(frmMain)
        ClickMenu(frmMain, "RevertDatabaseToolStripMenuItem")
        frmRevert = WaitForForm("RevertDatabase")
    End Sub

    ''' <summary>
    ''' The department is set first. The equipment list is only touched when it has items, and
    ''' passing Select Equipment picks that placeholder, meaning no equipment.
    ''' </summary>
    Private Sub Choose(ByVal strDepartment As String, ByVal strEquipment As String)
        OnUi(Sub()
                 Dim cmbDepartment As ComboBox = Control(Of ComboBox)(frmRevert, "CmbDepartment")
                 cmbDepartment.SelectedIndex = cmbDepartment.FindStringExact(strDepartment)
                 Dim cmbEquipment As ComboBox = Control(Of ComboBox)(frmRevert, "cmbEquipment")
                 If cmbEquipment.Items.Count > 0 Then cmbEquipment.SelectedIndex = cmbEquipment.FindStringExact(strEquipment)
             End Sub)
    End Sub


    ''' <summary>
    ''' What the upgrade wrote for an equipment: its row, parameters, trails, SMS and log tables.
    ''' </summary>
    Private Function EquipmentRows(ByVal strId As String) As Integer
        ' The ! escape makes the underscore literal, so a log table ending in _1001 matches while
        ' one ending in _10010 does not; each matching table counts as one.
        Dim intRows As Integer = Archive("SELECT name FROM sys.objects WHERE name LIKE 'EquipmentMaster%Log!_' + @Id ESCAPE '!'", New SqlParameter("@Id", strId)).Count
        For Each strTable As String In {"EquipmentMaster", "EquipmentMasterParameter", "EquipmentMasterAuditTrail", "EquipmentMasterAlarmAuditTrail", "SMSLog"}
            ' Rows for the id in each listed table are added to the count.
            intRows += Archive("SELECT EquipmentMasterId FROM " & strTable & " WHERE EquipmentMasterId = @Id", New SqlParameter("@Id", strId)).Count
        Next
        Return intRows
    End Function

    <Fact>
    Public Sub ADepartmentRevertRemovesItsEquipmentAndUsersButTheAdministrator()
        ' Select Equipment leaves no equipment chosen, so the whole department is reverted.
        Choose("Stores", "Select Equipment")
        Assert.Equal({"Are you sure? You want to revert this department\s.", "Revert Process Completed.."}, Click(frmRevert, "btnImport", "Yes"))

        Assert.Equal(0, EquipmentRows("1001") + EquipmentRows("1002"))
        ' Of the users, only 1001, the Administrator, remains, and the user audit trail is
        ' emptied.
        Assert.Equal({"1001|Administrator"}, Archive("SELECT UserId, UserName FROM UserMaster"))
        Assert.Empty(Archive("SELECT UserId FROM UserMasterAuditTrail"))
        Assert.Contains("DB Revert Process Done For Department :Stores", File.ReadAllText(Path.Combine(AppFolder, "DataLog.txt")))
    End Sub

    <Fact>
    Public Sub AnEquipmentRevertRemovesThatEquipmentOnly()
        Choose("Stores", "Incubator")
        Assert.Equal({"Are you sure? You want to revert this Equipment only.", "Equipment Name :Incubator Deleted."}, Click(frmRevert, "btnEquipmentRevert", "Yes"))

        Assert.Equal(0, EquipmentRows("1001"))
        ' Equipment 1002 keeps all 8 rows it had after the upgrade.
        Assert.Equal(8, EquipmentRows("1002"))
        Assert.Equal(3, Archive("SELECT UserId FROM UserMaster").Count)
    End Sub

    <Fact>
    Public Sub TheRevertsAskForTheirChoicesAndNoRemovesNothing()
        ' With no department chosen, the two buttons word their refusals differently.
        Assert.Equal({"Please select Department  to revert the data."}, Click(frmRevert, "btnImport"))
        Assert.Equal({"Please Select Department Name !"}, Click(frmRevert, "btnEquipmentRevert"))
        Choose("Stores", "Select Equipment")
        Assert.Equal({"Please Select Equipment Name !"}, Click(frmRevert, "btnEquipmentRevert"))

        Assert.Equal({"Are you sure? You want to revert this department\s.", "Revert process terminated."}, Click(frmRevert, "btnImport", "No"))
        Choose("Stores", "Incubator")
        Assert.Equal({"Are you sure? You want to revert this Equipment only.", "Revert process terminated."}, Click(frmRevert, "btnEquipmentRevert", "No"))
        ' Answering No left 1001's 11 rows and all three users in place.
        Assert.Equal(11, EquipmentRows("1001"))
        Assert.Equal(3, Archive("SELECT UserId FROM UserMaster").Count)
    End Sub

    ''' <summary>
    ''' A department whose own users carry no prefix is given one from the whole archive, here
    ''' Warehouse's 101: the revert still removes no other department's users.
    ''' </summary>
    <Fact>
    Public Sub ADepartmentRevertLeavesOtherDepartmentsUsers()
        ' Lab and Warehouse join Stores, each with one user: 7 in Lab, 1012 in Warehouse and 10050
        ' in Stores.
        For Each strBranch As String In {"Lab", "Warehouse"}
            TestServer.Execute("ICDAS2_1_Archive", "INSERT INTO BranchMaster (BranchName, BusinessUnitId) VALUES (@Name, 1)", New SqlParameter("@Name", strBranch))
        Next
        For Each strUser As String In {"7|Lab", "1012|Warehouse", "10050|Stores"}
            TestServer.Execute("ICDAS2_1_Archive", "INSERT INTO UserMaster (UserId, BranchId, UserName) SELECT @Id, BranchId, 'User' FROM BranchMaster WHERE BranchName = @Branch",
                               New SqlParameter("@Id", strUser.Split("|"c)(0)), New SqlParameter("@Branch", strUser.Split("|"c)(1)))
        Next
        ' The window is replaced by a new one, opened after the inserts, so that its department
        ' list is read once Lab exists.
        OnUi(Sub() frmRevert.Dispose())
        ' The main window is found by name because the constructor's reference to it was local.
        ClickMenu(WaitForForm("MDIParent1"), "RevertDatabaseToolStripMenuItem")
        Dim frmLab As Form = WaitForForm("RevertDatabase")
        OnUi(Sub() Control(Of ComboBox)(frmLab, "CmbDepartment").SelectedIndex = Control(Of ComboBox)(frmLab, "CmbDepartment").FindStringExact("Lab"))

        ' Only the last message is checked; after Lab's revert, none of the three users is gone.
        Assert.Equal("Revert Process Completed..", Click(frmLab, "btnImport", "Yes").Last())
        Assert.Equal({"7", "1012", "10050"}, Archive("SELECT UserId FROM UserMaster WHERE UserName = 'User' ORDER BY UserId"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeForms()
    End Sub
End Class
