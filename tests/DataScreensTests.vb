''' <summary>
''' Job 10: the Data Log, Alarm Log and audit trail screens that MDIParent1's hidden menu items
''' open: export to Excel from the working database, delete a date range in the archive.
''' </summary>
Public Class DataScreensTests
    Implements IDisposable

    ''' <summary>
    ''' The main window from LogIn, kept so that each test can open its screen from the menu.
    ''' </summary>
    Private ReadOnly frmMain As Form
    ''' <summary>
    ''' Every export in these tests is read back from this one path, so Workbook reads whatever file
    ''' the last export wrote there.
    ''' </summary>
    Private ReadOnly strWorkbook As String = Path.Combine(AppFolder, "Excel", "TempExcel.xls")

    ''' <summary>
    ''' Each test gets a fresh server. Equipment 1001, Incubator, goes into both the working and the
    ''' archive database, because exports read the first and deletes work on the second. User 1002
    ''' has an encrypted login name, which the audit trails must show decrypted as op1.
    ''' </summary>
    Public Sub New()
        TestServer.Start()
        For Each strDatabase As String In {"ICDAS2_1", "ICDAS2_1_Archive"}
            TestServer.Execute(strDatabase, "INSERT INTO EquipmentMaster (EquipmentMasterId, EquipmentName, EquipmentType, Version, ActiveChannel) VALUES (1001, 'Incubator', 'CI', '410', 2)")
        Next
        TestServer.Execute("ICDAS2_1", "INSERT INTO UserMaster (UserId, UserName, LoginName) VALUES (1002, 'Operator One', @LoginName)", New SqlParameter("@LoginName", clsCryptography.Encrypt("op1")))
        ' Deleting the workbook first means a test that expects no export, such as the empty data
        ' log, cannot pass on a file left by an earlier test.
        File.Delete(strWorkbook)
        frmMain = LogIn()
    End Sub

    ''' <summary>
    ''' Opens a screen through its menu item, which the designer hides, and sets its date range to
    ''' the 1st of December 2026.
    ''' </summary>
    Private Function Open(ByVal strItem As String, ByVal strForm As String) As Form
        ClickMenu(frmMain, strItem)
        Dim frmScreen As Form = WaitForForm(strForm)
        ' Controls belong to the UI thread, so the pickers are set inside OnUi. The to-time of
        ' 23:59 makes the range cover the whole day, which the delete tests rely on: a row at
        ' 23:59 is removed, and one at midnight of the next day stays.
        OnUi(Sub()
                 Control(Of DateTimePicker)(frmScreen, "qsrReportFromDate").Value = New Date(2026, 12, 1)
                 Control(Of DateTimePicker)(frmScreen, "qsrReportToDate").Value = New Date(2026, 12, 1, 23, 59, 0)
             End Sub)
        Return frmScreen
    End Function

    Private Sub Choose(ByVal frmScreen As Form, ByVal strList As String, ByVal strItem As String)
        OnUi(Sub()
                 Dim cmbList As ComboBox = Control(Of ComboBox)(frmScreen, strList)
                 ' FindStringExact gives -1 for a text that is not in the list, and setting
                 ' SelectedIndex to -1 leaves nothing selected rather than throwing.
                 cmbList.SelectedIndex = cmbList.FindStringExact(strItem)
             End Sub)
    End Sub

    ''' <summary>
    ''' The sheet's name, then its rows with their cells as text.
    ''' </summary>
    Private Function Workbook() As List(Of String)
        ' The file is read with HSSF, which handles the older .xls format, and Using closes it
        ' before the test goes on.
        Using fsBook As New FileStream(strWorkbook, FileMode.Open, FileAccess.Read)
            Dim shtSheet As NPOI.SS.UserModel.ISheet = New NPOI.HSSF.UserModel.HSSFWorkbook(fsBook).GetSheetAt(0)
            Dim lstRows As New List(Of String) From {shtSheet.SheetName}
            ' LastRowNum is the zero-based index of the last row, so the loop includes it; a
            ' header and two data rows give indexes 0 to 2.
            For intRow As Integer = 0 To shtSheet.LastRowNum
                ' The cells are joined with | so that a whole row compares as one string.
                lstRows.Add(String.Join("|", shtSheet.GetRow(intRow).Cells.Select(Function(c) c.ToString())))
            Next
            Return lstRows
        End Using
    End Function

    ''' <summary>
    ''' One sensor-log row. Both sensors share limits of 30.0 to 40.0 around a set value of 37.0,
    ''' with readings of 36.5 and 41.5; the time and ReviewedApprovedStatus come from parameters.
    ''' </summary>
    Private Const LogRow As String = "INSERT INTO EquipmentMasterLog_1001 (EquipmentMasterId, LogDateTime, SensorLowerLowerValue1, SensorLowerValue1, SensorSetValue1, SensorValue1, SensorUpperValue1, SensorUpperUpperValue1, SensorType1, " &
               "SensorLowerLowerValue2, SensorLowerValue2, SensorSetValue2, SensorValue2, SensorUpperValue2, SensorUpperUpperValue2, SensorType2, ReviewedApprovedStatus) " &
               "VALUES (1001, @When, '30.0', '35.0', '37.0', '36.5', '39.0', '40.0', 'T', '30.0', '35.0', '37.0', '41.5', '39.0', '40.0', 'T', @Status)"

    <Fact>
    Public Sub TheDataLogExportWritesTheChosenRangeAndTypeToTheWorkbook()
        ' The table interleaves each sensor's 1 and 2 columns, yet the expected header lists all
        ' of sensor 1 before sensor 2 and drops the Sensor prefix, so the export does not simply
        ' copy the table's column order.
        TestServer.Execute("ICDAS2_1", "CREATE TABLE EquipmentMasterLog_1001 (EquipmentMasterId bigint, LogDateTime datetime, " &
                           String.Join(", ", {"SensorLowerLowerValue", "SensorLowerValue", "SensorSetValue", "SensorValue", "SensorUpperValue", "SensorUpperUpperValue", "SensorType"}.SelectMany(Function(c) {c & "1 nvarchar(10)", c & "2 nvarchar(10)"})) &
                           ", ReviewedApprovedStatus tinyint)")
        ' Each entry is time|status. Of the four, the third has status 1 and the fourth falls on
        ' the next day, so only the first two are expected in the workbook.
        For Each strRow As String In {"2026-12-01 10:00:00|0", "2026-12-01 10:05:00|0", "2026-12-01 10:10:00|1", "2026-12-02 10:00:00|0"}
            TestServer.Execute("ICDAS2_1", LogRow, New SqlParameter("@When", strRow.Split("|"c)(0)), New SqlParameter("@Status", strRow.Split("|"c)(1)))
        Next
        Dim frmDataLog As Form = Open("mnuDatalog", "DataLogAnalysis")
        ' The sheet is named after the chosen equipment, which is why Incubator heads the expected
        ' list.
        Choose(frmDataLog, "qsrEquipmentName", "Incubator")

        Click(frmDataLog, "btnExcel")
        Dim lstRows As List(Of String) = Workbook()
        Assert.Equal({"Incubator",
                      "LogDateTime|LowerLowerValue1|LowerValue1|SetValue1|Value1|UpperValue1|UpperUpperValue1|Type1|LowerLowerValue2|LowerValue2|SetValue2|Value2|UpperValue2|UpperUpperValue2|Type2",
                      "2026-Dec-01 10:00:00|30.0|35.0|37.0|36.5|39.0|40.0|T|30.0|35.0|37.0|41.5|39.0|40.0|T",
                      "2026-Dec-01 10:05:00|30.0|35.0|37.0|36.5|39.0|40.0|T|30.0|35.0|37.0|41.5|39.0|40.0|T"}, lstRows)
        ' Sensor cells show one decimal, a negative reading with its sign.
        Using fsBook As New FileStream(strWorkbook, FileMode.Open, FileAccess.Read)
            ' Row 1 is the first data row, and cell 1 is its first sensor value.
            Assert.Equal("##0.0", New NPOI.HSSF.UserModel.HSSFWorkbook(fsBook).GetSheetAt(0).GetRow(1).GetCell(1).CellStyle.GetDataFormatString())
        End Using
    End Sub

    <Fact>
    Public Sub TheDataLogDeleteRemovesTheRangeOfTheEquipmentOnly()
        ' The archive's log table for the equipment is made by the stored procedure, which takes
        ' the id as text.
        TestServer.Execute("ICDAS2_1_Archive", "EXEC EquipmentMasterLog_CreateTable '1001'")
        ' The five times lie just before the range, at its start, inside it, at its last minute
        ' and just after it, so both ends of the range are tested.
        For Each strWhen As String In {"2026-11-30 23:59:00", "2026-12-01 00:00:00", "2026-12-01 12:00:00", "2026-12-01 23:59:00", "2026-12-02 00:00:00"}
            TestServer.Execute("ICDAS2_1_Archive", "INSERT INTO EquipmentMasterLog_1001 (EquipmentMasterId, LogDateTime) VALUES (1001, @When)", New SqlParameter("@When", strWhen))
        Next
        Dim frmDataLog As Form = Open("mnuDatalog", "DataLogAnalysis")
        Choose(frmDataLog, "qsrEquipmentName", "Incubator")

        ' Answering No must leave all five rows; Yes then removes the three inside the range and
        ' keeps the two outside it.
        Assert.Equal({"ARE YOU SURE YOU WANT TO DELETE LOG"}, Click(frmDataLog, "cmdDeleteLog", "No"))
        Assert.Equal(5, Archive("SELECT LogDateTime FROM EquipmentMasterLog_1001").Count)
        Assert.Equal({"ARE YOU SURE YOU WANT TO DELETE LOG", "RECORDS DELETED SUCCESSFULLY."}, Click(frmDataLog, "cmdDeleteLog", "Yes"))
        Assert.Equal({"2026-11-30 23:59:00", "2026-12-02 00:00:00"}, Archive("SELECT LogDateTime FROM EquipmentMasterLog_1001 ORDER BY LogDateTime"))
    End Sub

    <Fact>
    Public Sub TheDataLogAsksForEquipmentAndSaysWhenNothingIsFound()
        ' No equipment is chosen yet, so export, delete and save must each refuse with the same
        ' message.
        Dim frmDataLog As Form = Open("mnuDatalog", "DataLogAnalysis")
        For Each strButton As String In {"btnExcel", "cmdDeleteLog", "cmdSave"}
            Assert.Equal({"Please Select Equipment"}, Click(frmDataLog, strButton))
        Next
        ' The log table is created but left empty, so the export finds the equipment yet no rows.
        TestServer.Execute("ICDAS2_1", "CREATE TABLE EquipmentMasterLog_1001 (EquipmentMasterId bigint, LogDateTime datetime, SensorLowerLowerValue1 nvarchar(10), SensorLowerValue1 nvarchar(10), SensorSetValue1 nvarchar(10), " &
                           "SensorValue1 nvarchar(10), SensorUpperValue1 nvarchar(10), SensorUpperUpperValue1 nvarchar(10), SensorType1 nvarchar(5), SensorLowerLowerValue2 nvarchar(10), SensorLowerValue2 nvarchar(10), " &
                           "SensorSetValue2 nvarchar(10), SensorValue2 nvarchar(10), SensorUpperValue2 nvarchar(10), SensorUpperUpperValue2 nvarchar(10), SensorType2 nvarchar(5), ReviewedApprovedStatus tinyint)")
        Choose(frmDataLog, "qsrEquipmentName", "Incubator")
        Assert.Equal({"NO RECORDS FOUND.."}, Click(frmDataLog, "btnExcel"))
        ' With nothing found, no workbook is written.
        Assert.False(File.Exists(strWorkbook))
    End Sub

    <Fact>
    Public Sub TheAlarmLogExportsAndDeletesItsRangeAndItsSaveIsUnderDevelopment()
        ' The export reads this alarm trail in the working database, while the delete works on
        ' DeviceMasterAlarmLog in the archive, whose two rows lie inside and after the range.
        TestServer.Execute("ICDAS2_1", "INSERT INTO EquipmentMasterAlarmAuditTrail (EquipmentMasterId, AlarmLogDateTime, AlarmEvent, ReviewedApprovedStatus) VALUES (1001, '2026-12-01 10:20:00', 'High temperature', 0)")
        For Each strWhen As String In {"2026-12-01 10:20:00", "2026-12-02 10:20:00"}
            TestServer.Execute("ICDAS2_1_Archive", "INSERT INTO DeviceMasterAlarmLog (DeviceMasterId, AlarmLogDateTime, AlarmEvent) VALUES (1001, @When, 'High temperature')", New SqlParameter("@When", strWhen))
        Next
        Dim frmAlarmLog As Form = Open("mnuAlarmLog", "AlarmLogAnalysis")
        ' Before a choice is made, the alarm screen asks for a Device, not for Equipment.
        Assert.Equal({"Please Select Device"}, Click(frmAlarmLog, "btnExcel"))
        Choose(frmAlarmLog, "qsrEquipmentName", "Incubator")

        Click(frmAlarmLog, "btnExcel")
        Assert.Equal({"Incubator", "AlarmLogDateTime|AlarmEvent", "2026-Dec-01 10:20:00|High temperature"}, Workbook())
        ' Only the in-range archive row is removed, leaving the next day's.
        Assert.Equal({"ARE YOU SURE YOU WANT TO DELETE LOG", "RECORDS DELETED SUCCESSFULLY."}, Click(frmAlarmLog, "cmdDeleteLog", "Yes"))
        Assert.Equal({"2026-12-02 10:20:00"}, Archive("SELECT AlarmLogDateTime FROM DeviceMasterAlarmLog"))
        Assert.Equal({"UNDER DEVELOPMENT"}, Click(frmAlarmLog, "cmdSave"))
    End Sub

    ''' <summary>
    ''' Each audit trail's menu item sets its type; its report runs in the working database and the
    ''' workbook takes its columns but the ids, with login names decrypted.
    ''' </summary>
    <Theory>
    <InlineData("mnuUserAuditTrail", "qsrUserName", "op1", "INSERT INTO UserMasterAuditTrail VALUES (5001, 1002, 'Login', '2026-12-01 08:00:00')",
                "UserMasterAuditTrailId|LogDateTime|LogEvent¦5001|2026-Dec-01 08:00:00|Login")>
    <InlineData("mnuEquipmentAuditTrail", "qsrEquipmentName", "Incubator", "INSERT INTO EquipmentMasterAuditTrail VALUES (7001, 1001, 'Set Value', '36', '37', 'Calibration', 1002, '2026-12-01 09:00:00')",
                "EquipmentMasterAuditTrailId|LogDateTime|Parameter|OldValue|ParameterNewValue|Comments|LoginName¦7001|2026-Dec-01 09:00:00|Set Value|36|37|Calibration|op1")>
    <InlineData("mnuAlarmAuditTrail", "qsrEquipmentName", "Incubator", "INSERT INTO EquipmentMasterAlarmAuditTrail (EquipmentMasterId, AlarmLogDateTime, AlarmEvent, AckUserId, AckDatetime, AckComments, ReviewedApprovedStatus) VALUES (1001, '2026-12-01 10:20:00', 'High temperature', 1002, '2026-12-01 10:25:00', 'Door closed', 0)",
                "EquipmentMasterAlarmAuditTrailId|AlarmLogDateTime|AlarmEvent|UserName|AckDatetime|AckComments|ReviewedApprovedStatus¦1|2026-Dec-01 10:20:00|High temperature|op1|01/12/2026 10:25:00|Door closed|0")>
    <InlineData("mnuEmailAuditTrail", "qsrEquipmentName", "Incubator", "INSERT INTO EmailLog (EquipmentMasterId, EmailDateTime, EmailFromAddress, EmailToAddress, EmailSubject, EmailMessage, EmailStatus) VALUES (1001, '2026-12-01 11:00:00', 'plant@example.com', 'ops@example.com', 'Alarm', 'High temperature', 1)",
                "EmailLogId|EmailDateTime|EmailFromAddress|EmailToAddress|EmailSubject|EmailMessage|EmailStatus¦1|2026-Dec-01 11:00:00|plant@example.com|ops@example.com|Alarm|High temperature|1")>
    <InlineData("mnuSMSAuditTrail", "qsrEquipmentName", "Incubator", "INSERT INTO SMSLog (EquipmentMasterId, SMSDateTime, MobileUserName, MobileNo, SMSMessage, SMSStatus) VALUES (1001, '2026-12-01 10:21:00', 'Ops', '5550101', 'High temperature', 1)",
                "SMSLogId|SMSDateTime|MobileUserName|MobileNo|SMSMessage|SMSStatus¦1|2026-Dec-01 10:21:00|Ops|5550101|High temperature|1")>
    Public Sub AnAuditTrailExportWritesItsReportToTheWorkbook(ByVal strItem As String, ByVal strList As String, ByVal strChoice As String, ByVal strRow As String, ByVal strExpected As String)
        ' The row goes into the working database, where each audit trail report runs.
        TestServer.Execute("ICDAS2_1", strRow)
        ' All five menu items open the same AuditTrailAnalysis form, and the item decides which
        ' trail it shows.
        Dim frmTrail As Form = Open(strItem, "AuditTrailAnalysis")
        Choose(frmTrail, strList, strChoice)

        Click(frmTrail, "btnExcel")
        ' The expected text holds the header and the row, split at ¦, after the chosen name that
        ' names the sheet; for the user trail that name is the decrypted login op1.
        Assert.Equal({strChoice}.Concat(strExpected.Split("¦"c)), Workbook())
    End Sub

    ''' <summary>
    ''' Each type's delete names its own archive table and date column.
    ''' </summary>
    <Theory>
    <InlineData("mnuUserAuditTrail", "qsrUserName", "op1", "UserAuditTrail (UserId, LogEvent, LogDateTime) VALUES (1002, 'Login', @When)", "LogDateTime FROM UserAuditTrail")>
    <InlineData("mnuEquipmentAuditTrail", "qsrEquipmentName", "Incubator", "EquipmentMasterAuditTrail (EquipmentMasterAuditTrailId, EquipmentMasterId, AuditTrailDate) VALUES (abs(random()), 1001, @When)", "AuditTrailDate FROM EquipmentMasterAuditTrail")>
    <InlineData("mnuAlarmAuditTrail", "qsrEquipmentName", "Incubator", "EquipmentMasterAlarmAuditTrail (EquipmentMasterId, AlarmLogDateTime) VALUES (1001, @When)", "AlarmLogDateTime FROM EquipmentMasterAlarmAuditTrail")>
    <InlineData("mnuSMSAuditTrail", "qsrEquipmentName", "Incubator", "SMSAuditTrail (EquipmentMasterId, SMSDateTime) VALUES (1001, @When)", "SMSDateTime FROM SMSAuditTrail")>
    <InlineData("mnuEmailAuditTrail", "qsrEquipmentName", "Incubator", "EmailLog (EquipmentMasterId, EmailDateTime) VALUES (1001, @When)", "EmailDateTime FROM EmailLog")>
    Public Sub AnAuditTrailDeleteRemovesItsRangeOnly(ByVal strItem As String, ByVal strList As String, ByVal strChoice As String, ByVal strInsert As String, ByVal strSelect As String)
        ' One row lies inside the range and one on the following day; only the latter must remain.
        For Each strWhen As String In {"2026-12-01 08:00:00", "2026-12-02 08:00:00"}
            ' Each case's insert names its own table and date column, so the same delete click is
            ' checked against every archive table.
            TestServer.Execute("ICDAS2_1_Archive", "INSERT INTO " & strInsert, New SqlParameter("@When", strWhen))
        Next
        Dim frmTrail As Form = Open(strItem, "AuditTrailAnalysis")
        Choose(frmTrail, strList, strChoice)

        ' These trails use their own prompt and success texts, unlike the data and alarm logs.
        Assert.Equal({"ARE YOU SURE YOU WANT TO DELETE LOG ? ", "RECORDS DELETE SUCCESSFULLY"}, Click(frmTrail, "cmdDelete", "Yes"))
        Assert.Equal({"2026-12-02 08:00:00"}, Archive("SELECT " & strSelect))
    End Sub

    ''' <summary>
    ''' The filter matches the field anywhere, its start included.
    ''' </summary>
    <Fact>
    Public Sub AnAuditTrailDeleteKeepsWhatItsFilterDoesNotMatch()
        ' Both SMS rows share the equipment and a time inside the range, so only the filter can
        ' tell them apart.
        For Each strMobile As String In {"5550101", "4440101"}
            TestServer.Execute("ICDAS2_1_Archive", "INSERT INTO SMSAuditTrail (EquipmentMasterId, SMSDateTime, MobileNo) VALUES (1001, '2026-12-01 08:00:00', @Mobile)", New SqlParameter("@Mobile", strMobile))
        Next
        Dim frmTrail As Form = Open("mnuSMSAuditTrail", "AuditTrailAnalysis")
        Choose(frmTrail, "qsrEquipmentName", "Incubator")
        ' The filter 555 matches 5550101 at its start and does not match 4440101, so only the
        ' first row is deleted.
        OnUi(Sub() Control(Of TextBox)(frmTrail, "qsrFilterParameter").Text = "555")

        Click(frmTrail, "cmdDelete", "Yes")
        Assert.Equal({"4440101"}, Archive("SELECT MobileNo FROM SMSAuditTrail"))
    End Sub

    <Fact>
    Public Sub TheAuditTrailsAskForTheirUserOrEquipment()
        Dim frmTrail As Form = Open("mnuUserAuditTrail", "AuditTrailAnalysis")
        Assert.Equal({"Please Select Login Name"}, Click(frmTrail, "btnExcel"))
        ' Disposing the user trail's window leaves the window that the equipment item opens as the
        ' only AuditTrailAnalysis form.
        OnUi(Sub() frmTrail.Dispose())
        ' The equipment trail asks for equipment, where the user trail asks for a login name.
        Assert.Equal({"Please Select Equipment"}, Click(Open("mnuEquipmentAuditTrail", "AuditTrailAnalysis"), "btnExcel"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeForms()
    End Sub
End Class
