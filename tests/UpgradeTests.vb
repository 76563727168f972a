''' <summary>
''' Jobs 5 to 7: Upgrade Database, users and equipment from the restored old version into the
''' archive, and the PDF of its activity log.
''' </summary>
Public Class UpgradeTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own instance, so every test starts from a fresh login and its own Upgrade
    ''' Database form, and Dispose removes them afterwards.
    ''' </summary>
    Private ReadOnly frmUpgrade As Form

    ''' <summary>
    ''' Steps run in this order: the server is started and the old version is prepared before the
    ''' program logs in, so the form opens on that state.
    ''' </summary>
    Public Sub New()
        TestServer.Start()
        TestServer.PrepareUpgrade()
        ' The Export PDF test moves the current directory elsewhere, so each test resets it to the
        ' program folder here.
        Environment.CurrentDirectory = AppFolder
        ' File.Delete does not throw when the file is absent; emptying the log first means each
        ' DataLog.txt assertion only sees this test's lines.
        File.Delete(Path.Combine(AppFolder, "DataLog.txt"))
        ' LogIn returns the main form, and ClickMenu searches its tool strips, including
        ' drop-downs, for the MenuUpgradeDB item.
        ClickMenu(LogIn(), "MenuUpgradeDB")
        frmUpgrade = WaitForForm("DataUpgrade")
    End Sub

    ''' <summary>
    ''' When strEquipment is Nothing, the equipment list's first entry is selected; the tests use
    ''' that to mean all equipment.
    ''' </summary>
    Private Sub Choose(ByVal strDepartment As String, ByVal strPrefix As String, Optional ByVal strEquipment As String = Nothing)
        UpgradeForm.Choose(frmUpgrade, strDepartment, strPrefix, strEquipment)
    End Sub

    ''' <summary>
    ''' strLast is the start of the closing message that ends the wait; answers are used in order,
    ''' and OK is given once they run out.
    ''' </summary>
    Private Function Import(ByVal strButton As String, ByVal strLast As String, ByVal ParamArray strAnswers() As String) As List(Of String)
        Return UpgradeForm.Import(frmUpgrade, strButton, strLast, strAnswers)
    End Function

    ''' <summary>
    ''' On a new archive, which holds only its administrator 1001, the first department chosen is
    ''' proposed prefix 101. While the users go in, the equipment import cannot be started.
    ''' </summary>
    <Fact>
    Public Sub UsersLandInTheArchiveWithTheProposedPrefixAndTheirAuditTrails()
        ' ChooseDepartment raises SelectionChangeCommitted as a user's pick does; with only 1001
        ' in the archive, the form proposes 101.
        Assert.Equal("101", UpgradeForm.ChooseDepartment(frmUpgrade, "Stores"))
        ' This starts True, so the assertion passes only if the read inside the action found the
        ' button disabled.
        Dim blnEquipmentImportOpen As Boolean = True
        ' The click and the read happen in one UI-thread action, so the Enabled state is taken
        ' right after the click handler has returned, while the import is still under way.
        Dim lstMessages As List(Of String) = Run(Sub()
                                                     Control(Of Button)(frmUpgrade, "btnImportUser").PerformClick()
                                                     blnEquipmentImportOpen = Control(Of Button)(frmUpgrade, "btnImport").Enabled
                                                 End Sub)
        ' Run returns once the handler does, but the success box can come later; the condition
        ' checks the messages already gathered together with the new ones.
        lstMessages.AddRange(AnswerUntil(Function(l) lstMessages.Concat(l).Any(Function(m) m.StartsWith("User Import Successfull"))))
        Assert.False(blnEquipmentImportOpen)
        ' Exactly one box is expected over the whole import.
        Assert.Equal({"User Import Successfull !!"}, lstMessages)

        ' The expected ids are the prefix followed by the old id: with 101, old user 3 (the
        ' Supervisor, as the Restore update below shows) becomes 1013. Login names and passwords
        ' are expected in their encrypted form, computed with the program's own Encrypt.
        Assert.Equal({"1001|1001|NULL|NULL|Administrator|NULL|NULL|NULL|NULL|NULL",
                      "1012|1001|1|D|Operator One|" & clsCryptography.Encrypt("op1") & "|" & clsCryptography.Encrypt("pass1") & "|30|0|True",
                      "1013|1002|1|D|Supervisor|" & clsCryptography.Encrypt("sup") & "|" & clsCryptography.Encrypt("pass2") & "|60|0|False"},
                     Archive("SELECT UserId, UserGroupId, BranchId, UserType, UserName, LoginName, UserPassword, PasswordFrequency, UserLockCount, UserStatus FROM UserMaster ORDER BY UserId"))
        Assert.Equal({"10111|1012|Login", "10112|1012|Logout", "10113|1013|Login"}, Archive("SELECT UserMasterAuditTrailId, UserId, LogEvent FROM UserMasterAuditTrail ORDER BY 1"))
        ' This is proof the import wrote to DataLog.txt, since the constructor deleted it.
        Assert.Contains("User: Operator One Created", File.ReadAllText(Path.Combine(AppFolder, "DataLog.txt")))
    End Sub

    ''' <summary>
    ''' The users go in one transaction: a user that cannot be written, or whose data cannot be
    ''' read, undoes those before it.
    ''' </summary>
    <Fact>
    Public Sub AUserThatFailsUndoesTheWholeUserImport()
        ' Under prefix 100 the Supervisor would become 1003, so this row makes writing that second
        ' user fail.
        TestServer.Execute("ICDAS2_1_Archive", "INSERT INTO UserMaster (UserId, BranchId, UserName) VALUES (1003, 1, 'Taken')")
        Choose("Stores", "100")

        Dim lstMessages As List(Of String) = Import("btnImportUser", "Error on")
        Assert.Equal("Error onSupervisor", lstMessages.Last())
        ' Operator One, written before the failure, is gone too; only the administrator and the
        ' blocking row remain.
        Assert.Equal({"1001|Administrator", "1003|Taken"}, Archive("SELECT UserId, UserName FROM UserMaster ORDER BY UserId"))

        ' The collision is removed, and then the Supervisor's LoginName is nulled in the old data,
        ' so this time the failure comes from reading rather than writing.
        TestServer.Execute("ICDAS2_1_Archive", "DELETE FROM UserMaster WHERE UserId = 1003")
        TestServer.Execute("ICDAS2_1_Restore", "UPDATE UserMaster SET LoginName = NULL WHERE UserId = 3")
        Assert.StartsWith("Error on Supervisor", Import("btnImportUser", "Error on").Last())
        Assert.Equal({"1001|Administrator"}, Archive("SELECT UserId, UserName FROM UserMaster ORDER BY UserId"))
    End Sub

    <Fact>
    Public Sub EquipmentLandsInTheArchiveWithLogsAuditTrailAlarmsAndSms()
        Choose("Stores", "100")
        ' Users go first; otherwise btnImport answers "Please Import Respective Users First !".
        Import("btnImportUser", "User Import Successfull")
        Assert.Equal({"Data Import Successfull !!"}, Import("btnImport", "Data Import Successfull"))

        Assert.Equal({"1001|1|Incubator|10.0.0.11|2|5|CI|True|410", "1002|1|Humidity Chamber|10.0.0.12|4|5|HC|True|410"},
                     Archive("SELECT EquipmentMasterId, BranchId, EquipmentName, EquipmentId, ActiveChannel, EquipmnetLogRate, EquipmentType, EquipmentStatus, Version FROM EquipmentMaster ORDER BY 1"))
        Assert.Equal(6, Archive("SELECT name FROM sys.objects WHERE name LIKE 'EquipmentMaster%Log%'").Count)
        ' The number of parameter rows per equipment matches its ActiveChannel: 2 for the CI and 4
        ' for the HC.
        Assert.Equal({"1001|CI|1", "1001|CI|2", "1002|HC|1", "1002|HC|2", "1002|HC|3", "1002|HC|4"}, Archive("SELECT EquipmentMasterId, EquipmentType, ParameterNo FROM EquipmentMasterParameter ORDER BY 1, 3"))
        ' CI: one archive row a log row; HC: the two rows of a reading in one.
        Assert.Equal({"2026-12-01 10:00:00|36.5|37.0|0.0|35.0|39.0|T|T|37.0|0", "2026-12-01 10:05:00|36.7|37.1|0.0|35.0|39.0|T|T|37.0|0", "2026-12-01 10:10:00|36.7|37.2|0.0|35.0|39.0|T|T|37.0|0"},
                     Archive("SELECT LogDateTime, SensorValue1, SensorValue2, SensorValue3, SensorLowerValue1, SensorUpperValue2, SensorType1, SensorType2, SensorSetValue1, ReviewedApprovedStatus FROM EquipmentMasterLog_1001 ORDER BY LogDateTime"))
        ' Each expected HC row holds four values, because two old rows make one reading.
        Assert.Equal({"2026-12-01 11:00:00|25.0|60.1|25.2|61.4|T|H|25.0|60.0", "2026-12-01 11:05:00|25.2|60.5|25.3|61.5|T|H|25.0|60.0"},
                     Archive("SELECT LogDateTime, SensorValue1, SensorValue2, SensorValue3, SensorValue4, SensorType1, SensorType2, SensorSetValue1, SensorSetValue2 FROM EquipmentMasterLog_1002 ORDER BY LogDateTime"))
        Assert.Equal({"1001000000|1001|Set Value|36|37|Calibration|1002|2026-11-20 12:00:00", "1001000001|1001|Upper Limit|38|39|Calibration|1002|2026-11-20 12:00:00"},
                     Archive("SELECT EquipmentMasterAuditTrailId, EquipmentMasterId, Parameter, ParameterOldValue, ParameterNewValue, Comments, UserId, AuditTrailDate FROM EquipmentMasterAuditTrail ORDER BY 1"))
        ' The second alarm was never acknowledged, so its acknowledgement columns stay NULL.
        Assert.Equal({"1001|2026-12-01 10:20:00|High temperature|1002|2026-12-01 10:25:00|Door closed|0", "1001|2026-12-01 10:40:00|Power failure|NULL|NULL|NULL|0"},
                     Archive("SELECT EquipmentMasterId, AlarmLogDateTime, AlarmEvent, AckUserId, AckDatetime, AckComments, ReviewedApprovedStatus FROM EquipmentMasterAlarmAuditTrail ORDER BY AlarmLogDateTime"))
        Assert.Equal({"1001|2026-12-01 10:21:00|5550101|High temperature on Incubator|0"}, Archive("SELECT EquipmentMasterId, SMSDateTime, MobileNo, SMSMessage, SMSStatus FROM SMSLog"))
        ' The control is read on the UI thread; the double space is part of the program's message.
        Dim strLog As String = OnUi(Function() Control(Of RichTextBox)(frmUpgrade, "txtActivityLog").Text)
        Assert.Contains("Equipment master log  3 uploaded", strLog)
        Assert.Contains("Equipment master log  4 uploaded", File.ReadAllText(Path.Combine(AppFolder, "DataLog.txt")))
    End Sub

    ''' <summary>
    ''' An incomplete last reading is written with zeros; an equipment without log rows still
    ''' brings its audit trail, alarms and SMS.
    ''' </summary>
    <Fact>
    Public Sub AnIncompleteLastReadingAndAnEmptyLogStillImport()
        ' This adds a lone row at 11:10 for old equipment 2 with no partner row, so the reading is
        ' incomplete; its 25.3 and 25.4 are expected in SensorValue1 and SensorValue3, with 0 in 2
        ' and 4.
        TestServer.Execute("ICDAS2_1_Restore", "INSERT INTO EquipmentDataLog VALUES (8, 2, 2, '2026-12-01 11:10:00', 25.3, 25.4, 25, 20, 30)")
        ' The Incubator (old id 1, archive 1001) loses every log row.
        TestServer.Execute("ICDAS2_1_Restore", "DELETE FROM EquipmentDataLog WHERE EquipmentId = 1")
        Choose("Stores", "100")
        Import("btnImportUser", "User Import Successfull")

        Assert.Equal({"Data Import Successfull !!"}, Import("btnImport", "Data Import Successfull"))
        Assert.Equal("2026-12-01 11:10:00|25.3|0|25.4|0", Archive("SELECT LogDateTime, SensorValue1, SensorValue2, SensorValue3, SensorValue4 FROM EquipmentMasterLog_1002 ORDER BY LogDateTime").Last())
        Assert.Empty(Archive("SELECT LogDateTime FROM EquipmentMasterLog_1001"))
        ' These counts match the full data seen in the equipment test: two audit rows, two alarms
        ' and one SMS.
        Assert.Equal(2, Archive("SELECT Parameter FROM EquipmentMasterAuditTrail WHERE EquipmentMasterId = 1001").Count)
        Assert.Equal(2, Archive("SELECT AlarmEvent FROM EquipmentMasterAlarmAuditTrail WHERE EquipmentMasterId = 1001").Count)
        Assert.Single(Archive("SELECT MobileNo FROM SMSLog WHERE EquipmentMasterId = 1001"))
    End Sub

    ''' <summary>
    ''' An equipment whose data cannot be read is rolled back, and the import stops there.
    ''' </summary>
    <Fact>
    Public Sub AnEquipmentThatFailsIsRolledBack()
        ' A NULL acknowledgement time on alarm 31 makes reading the Incubator's data fail.
        TestServer.Execute("ICDAS2_1_Restore", "UPDATE AlarmLog SET AckDateTime = NULL WHERE AlarmLogId = 31")
        Choose("Stores", "100")
        Import("btnImportUser", "User Import Successfull")

        ' The Incubator comes first, so neither equipment reaches the archive, not even into
        ' EquipmentMaster.
        Assert.StartsWith("Error on Incubator", Import("btnImport", "Error on").Last())
        Assert.Empty(Archive("SELECT EquipmentMasterId FROM EquipmentMaster"))
        Assert.Empty(Archive("SELECT EquipmentMasterId FROM EquipmentMasterAuditTrail"))
    End Sub

    ''' <summary>
    ''' One equipment, then all: the one already there is not imported again.
    ''' </summary>
    <Fact>
    Public Sub OneEquipmentThenAllSkipsTheOneAlreadyImported()
        ' The equipment is chosen by its exact text in the list.
        Choose("Stores", "100", "Incubator")
        Import("btnImportUser", "User Import Successfull")
        Assert.Equal({"Data Import Successfull !!"}, Import("btnImport", "Data Import Successfull"))
        Assert.Equal({"1001"}, Archive("SELECT EquipmentMasterId FROM EquipmentMaster"))

        Choose("Stores", "100")
        ' The existing equipment is reported and skipped, and the import still ends successfully.
        Assert.Equal({"Equipment Already Exist !", "Data Import Successfull !!"}, Import("btnImport", "Data Import Successfull"))
        Assert.Equal({"1001", "1002"}, Archive("SELECT EquipmentMasterId FROM EquipmentMaster ORDER BY 1"))
        ' The Incubator's three log rows are not written a second time.
        Assert.Equal(3, Archive("SELECT LogDateTime FROM EquipmentMasterLog_1001").Count)
    End Sub

    <Fact>
    Public Sub TheImportsCheckDepartmentAndPrefixAndChoosingADepartmentProposesTheNext()
        ' The checks come in this order: department, then prefix, then whether users for that
        ' prefix are in the archive (102 has none yet).
        Assert.Equal({"Please Select Department"}, Click(frmUpgrade, "btnImportUser"))
        Assert.Equal({"Please Select Department"}, Click(frmUpgrade, "btnImport"))
        Choose("Stores", "")
        Assert.Equal({"Please Enter  Department Prefix !"}, Click(frmUpgrade, "btnImport"))
        Choose("Stores", "102")
        Assert.Equal({"Please Import Respective Users First !"}, Click(frmUpgrade, "btnImport"))

        Choose("Stores", "101")
        Import("btnImportUser", "User Import Successfull")
        ' A prefix whose users are already in the archive is refused, and choosing the department
        ' again proposes the next prefix.
        Assert.Equal({"Select Department Data Already Uploaded!"}, Click(frmUpgrade, "btnImportUser"))
        Assert.Equal("102", UpgradeForm.ChooseDepartment(frmUpgrade, "Stores"))
        ' An archive whose ids carry no prefix gets the first one.
        TestServer.Execute("ICDAS2_1_Archive", "DELETE FROM UserMaster")
        ' With no users left in the archive, the first prefix is proposed again.
        Assert.Equal("100", UpgradeForm.ChooseDepartment(frmUpgrade, "Stores"))
    End Sub

    <Fact>
    Public Sub ExportPdfWritesTheActivityLogLines()
        Choose("Stores", "100")
        Import("btnImportUser", "User Import Successfull")
        Import("btnImport", "Data Import Successfull")
        Dim strPdf As String = Path.Combine(TestServer.Root, "ActivityLog.pdf")
        ' The line count is read before the export, from the same text box the PDF is built from.
        Dim intLines As Integer = OnUi(Function() Control(Of RichTextBox)(frmUpgrade, "txtActivityLog").Lines.Length)
        ' Away from the program folder, as after a file dialog elsewhere.
        Environment.CurrentDirectory = TestServer.Root

        ' strPdf is the answer given to the file dialog: its name goes into the dialog's file box
        ' and its save button is clicked.
        Click(frmUpgrade, "btnExportPDF", strPdf)
        Dim pdfDocument As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(strPdf, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
        ' 17 lines on the first page, 18 on each after it.
        Assert.Equal(If(intLines <= 17, 1, 2 + (intLines - 18) \ 18), pdfDocument.PageCount)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposed forms count as gone for WaitForForm, so the next test cannot find this test's
        ' login, main or upgrade window.
        DisposeForms()
    End Sub
End Class

''' <summary>
''' Drives the Upgrade Database form: a department and prefix chosen, an import run to its end.
''' </summary>
Public Module UpgradeForm
    Public Sub Choose(ByVal frmUpgrade As Form, ByVal strDepartment As String, ByVal strPrefix As String, Optional ByVal strEquipment As String = Nothing)
        ' Setting SelectedIndex in code does not raise SelectionChangeCommitted, so the form
        ' proposes no prefix here and the given one stays in place; a department not in the list
        ' gives -1 and clears the selection.
        OnUi(Sub()
                 Dim cmbDepartment As ComboBox = Control(Of ComboBox)(frmUpgrade, "CmbDepartment")
                 cmbDepartment.SelectedIndex = cmbDepartment.FindStringExact(strDepartment)
                 Control(Of TextBox)(frmUpgrade, "txtDepartmentPrefix").Text = strPrefix
                 Dim cmbEquipment As ComboBox = Control(Of ComboBox)(frmUpgrade, "cmbEquipment")
                 cmbEquipment.SelectedIndex = If(strEquipment Is Nothing, 0, cmbEquipment.FindStringExact(strEquipment))
             End Sub)
    End Sub

    ''' <summary>
    ''' Chooses a department as a click in the list does, the selection and then its
    ''' SelectionChangeCommitted, and gives back the prefix the form then proposes.
    ''' </summary>
    Public Function ChooseDepartment(ByVal frmUpgrade As Form, ByVal strDepartment As String) As String
        Dim cmbDepartment As ComboBox = Control(Of ComboBox)(frmUpgrade, "CmbDepartment")
        ' Run is used because the handler may show message boxes; the protected
        ' OnSelectionChangeCommitted is called through reflection to raise the event.
        Run(Sub()
                cmbDepartment.SelectedIndex = cmbDepartment.FindStringExact(strDepartment)
                GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(cmbDepartment, New Object() {EventArgs.Empty})
            End Sub)
        ' This runs after Run has returned, so the handler's proposed prefix is already in the
        ' box.
        Return OnUi(Function() Control(Of TextBox)(frmUpgrade, "txtDepartmentPrefix").Text)
    End Function

    ''' <summary>
    ''' Clicks an import button and answers until the import's closing message.
    ''' </summary>
    Public Function Import(ByVal frmUpgrade As Form, ByVal strButton As String, ByVal strLast As String, ByVal ParamArray strAnswers() As String) As List(Of String)
        ' Click answers only the boxes shown while the handler runs; the rest of the import may go
        ' on after it returns.
        Dim lstMessages As List(Of String) = Click(frmUpgrade, strButton, strAnswers)
        ' Answers already used are skipped, because AnswerUntil takes answers by the number of
        ' texts it has seen.
        lstMessages.AddRange(AnswerUntil(Function(l) lstMessages.Concat(l).Any(Function(m) m.StartsWith(strLast)), strAnswers.Skip(lstMessages.Count).ToArray()))
        ' The import counts as ended once both buttons are enabled again.
        WaitFor(Function() OnUi(Function() Control(Of Button)(frmUpgrade, "btnImportUser").Enabled AndAlso Control(Of Button)(frmUpgrade, "cmdClose").Enabled), "the import to end")
        Return lstMessages
    End Function

    ''' <summary>
    ''' The users and all equipment of the old version imported for the department Stores with
    ''' the prefix 100, through the program's Upgrade Database form, which is then closed.
    ''' </summary>
    Public Sub ImportDepartment(ByVal frmMain As Form)
        ' This repeats the steps the tests above take, so other test classes can start from an
        ' archive holding this department.
        ClickMenu(frmMain, "MenuUpgradeDB")
        Dim frmUpgrade As Form = WaitForForm("DataUpgrade")
        Choose(frmUpgrade, "Stores", "100")
        Import(frmUpgrade, "btnImportUser", "User Import Successfull")
        Import(frmUpgrade, "btnImport", "Data Import Successfull")
        Click(frmUpgrade, "cmdClose")
    End Sub
End Module
