Imports System.Data.SqlClient
Imports System.IO
Public NotInheritable Class AuditTrailAnalysis
    '--Variables for connection setup---------------------------------------------------------------------
    Dim SQLCmd As New SqlCommand() 'SQL Command for Connection
    Dim SQLDr As SqlDataReader 'SQL Data Reader
    Dim SQLGridDr As SqlDataReader 'SQL Data Reader
    Dim SQLGridCmd As New SqlCommand() 'SQL Command for Connection
    Dim clsOpenconnection As New clsConnection
    ''' <summary>
    ''' Holds the SQL text built by the export or delete handler. Each handler rebuilds it from the
    ''' start before running it, so nothing carries over between clicks.
    ''' </summary>
    Dim strQuery As String
    Dim Conn As SqlConnection 'Set connection as SQL Connection
    ''' <summary>
    ''' Filled by the export handler and disposed at the end of that handler. It is not used between
    ''' calls.
    ''' </summary>
    Dim MyDataSet As DataSet
    Dim MyDataTable As DataTable
    Dim MyDataAdapter As SqlDataAdapter
    Dim Str1 As String
    Dim strDeviceParaName As String
    ''' <summary>
    ''' Chooses which log the form works on: "U" user, "E" equipment, "A" equipment alarm, "EM"
    ''' email, "S" SMS. Load, export, import and delete all branch on it, so the caller must set it
    ''' before the form loads. Any other value matches no branch, and the form keeps its designer
    ''' captions.
    ''' </summary>
    Public strType As String
    Private Sub AuditTrailAnalysis_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setting AutomaticDelay also resets AutoPopDelay, InitialDelay and ReshowDelay from its
        ' own value. AutoPopDelay and InitialDelay are set after it, so they keep 5000 and 500.
        ' ReshowDelay is set before it and ends up as AutomaticDelay divided by 5, which is 0.
        ToolTip1.ShowAlways = True
        ToolTip1.ReshowDelay = 50
        ToolTip1.AutomaticDelay = 0
        ToolTip1.AutoPopDelay = 5000
        ToolTip1.InitialDelay = 500
        ' Formatting with a zero time and parsing the text back with CDate drops the time of day,
        ' so the default range starts at midnight. For example, if today is the 15th of a month,
        ' the range starts at 00:00:00 on the 16th of the previous month.
        qsrReportFromDate.Value = CDate(Now.AddMonths(-1).AddDays(+1).ToString("yyyy-MMM-dd 00:00:00"))
        ' The end of the default range is the last second of today, so rows logged earlier today
        ' fall inside the range.
        qsrReportToDate.Value = CDate(Now.ToString("yyyy-MMM-dd 23:59:59"))
        SetFormPosition(Me)

        ' The details grid is sized once, here. It is not sized again when the form is resized.
        SetDetailsGridPosition()
        ' Centres the progress label across the form, 150 pixels left of the midline, at a fixed
        ' height. For a form 1000 wide, it lands at x = 350.
        lblExporting.Location = New Point((Me.Width / 2) - 150, 188)
        ' The user list loads for every log type, because the equipment and alarm exports and
        ' deletes can also filter by user. Index 0 counts as "no user chosen" in every handler
        ' below.
        PopulateUserComboBox(qsrUserName, "Exec UserMaster_Populate", "Select User")
        If qsrUserName.Items.Count > 1 Then
            qsrUserName.SelectedIndex = 0
        End If
        ' Each branch sets the window title and the not-imported caption. It also shows or hides
        ' the pickers that the chosen log's report and import need.
        If strType = "U" Then
            Me.Text = "User Audit Trail"
            lblError.Text = "User audit trail which are not imported"
            lblDeviceName.Visible = False
            qsrEquipmentName.Visible = False
        ElseIf strType = "E" Then
            Me.Text = "Equipment Audit Trail"
            lblError.Text = "Equipement audit trail which are not imported"
            ' Every type except "U" needs an equipment choice. The export and import handlers
            ' reject index 0, so the default selection must be changed before either can run.
            PopulateComboBox(qsrEquipmentName, "Exec EquipmentMaster_Populate", "Select Equipment")
            If (qsrEquipmentName.Items.Count > 0) Then
                qsrEquipmentName.SelectedIndex = 0
            End If
            lblDeviceName.Visible = True
            qsrEquipmentName.Visible = True
        ElseIf strType = "A" Then
            Me.Text = "Equipment Alarm Audit Trail"
            lblError.Text = "Equipement Alarm Audit trail which are not imported"
            PopulateComboBox(qsrEquipmentName, "Exec EquipmentMaster_Populate", "Select Equipment")
            If (qsrEquipmentName.Items.Count > 0) Then
                qsrEquipmentName.SelectedIndex = 0
            End If
            lblDeviceName.Visible = True
            qsrEquipmentName.Visible = True
        ElseIf strType = "EM" Then
            Me.Text = "Email Audit Trail"
            lblError.Text = "Email audit trail which are not imported"
            PopulateComboBox(qsrEquipmentName, "Exec EquipmentMaster_Populate", "Select Equipment")
            If (qsrEquipmentName.Items.Count > 0) Then
                qsrEquipmentName.SelectedIndex = 0
            End If
            qsrEquipmentName.Visible = True
            ' The email and SMS report and delete queries take no user argument, so the user
            ' picker and its label are hidden.
            qsrUserName.Visible = False
            Label3.Visible = False
            lblDeviceName.Visible = True
            Label4.Text = "Email Address"
        ElseIf strType = "S" Then
            Me.Text = "SMS Audit Trail"
            lblError.Text = "SMS audit trail which are not imported"
            PopulateComboBox(qsrEquipmentName, "Exec EquipmentMaster_Populate", "Select Equipment")
            If (qsrEquipmentName.Items.Count > 0) Then
                qsrEquipmentName.SelectedIndex = 0
            End If
            qsrEquipmentName.Visible = True
            qsrUserName.Visible = False
            Label3.Visible = False
            lblDeviceName.Visible = True
            Label4.Text = "Mobile No"
        End If
        ' The group box caption repeats the window title, and the export writes the title of
        ' neither.
        grpMain.Text = Me.Text
    End Sub
    ''' <summary>
    ''' The grid fills the space under the group box with a 75-pixel margin below and is 100
    ''' narrower than the form. For example, a form 700 high with a 200-high group box gives a grid
    ''' 425 high.
    ''' </summary>
    Private Sub SetDetailsGridPosition()
        grdGrid.Height = Me.Height - grpMain.Height - 75
        grdGrid.Width = Me.Width - 100
    End Sub
    Private Sub cmbMachineName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles qsrEquipmentName.KeyPress
        If Asc(e.KeyChar) = 13 Then
        End If
    End Sub
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds a stored-procedure call for the selected log type and date range, and loads the
    ''' result into a DataTable. It then hands that table to CreateExcelFile, which writes a fixed
    ''' temporary workbook and opens it. The progress picture and label are always hidden when the
    ''' handler ends, including after a successful export.
    ''' </summary>
    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' KillExcel runs before the checks below, so it also runs when a check stops the export.
        Call KillExcel()
        ' Index 0 is the first entry of the list, so an export needs a real pick below it: a user
        ' for "U" and an equipment for the other four types.
        If strType = "U" Then
            If qsrUserName.SelectedIndex <= 0 Then
                MsgBox("Please Select Login Name", MsgBoxStyle.Information)
                qsrUserName.Focus()
                Exit Sub
            End If
        ElseIf strType = "E" Or strType = "A" Or strType = "EM" Or strType = "S" Then
            If qsrEquipmentName.SelectedIndex <= 0 Then
                MsgBox("Please Select Equipment", MsgBoxStyle.Information)
                qsrEquipmentName.Focus()
                Exit Sub
            End If
        End If
        Dim Conn1 As New SqlConnection
        Dim Conn As New SqlConnection
        Dim Cmd As SqlCommand
        Dim DA As SqlDataAdapter
        Try
            ' A new DataSet is made for each export; it is disposed at the end of the Try block.
            MyDataSet = New DataSet
            If strType = "U" Then
                ' The user report takes the from date, the to date and a user id. A fourth
                ' argument, the filter text, is added only when the filter box is not empty, so
                ' the procedure is called with either three or four arguments.
                strQuery = "Execute UserAuditTrail_Rpt '" & TranslateDateTime(qsrReportFromDate.Value) & "','" & TranslateDateTime(qsrReportToDate.Value) & "'"
                If qsrUserName.SelectedIndex > 0 Then
                    strQuery = strQuery & ",'" & qsrUserName.SelectedItem.itemData & "'"
                Else
                    strQuery = strQuery & ",''"
                End If
                ' Single quotes in the filter are doubled so that text such as it's stays inside
                ' one SQL string literal.
                If qsrFilterParameter.Text <> String.Empty Then
                    strQuery = strQuery & ",'" & qsrFilterParameter.Text.Replace("'", "''") & "'"
                End If
            ElseIf strType = "E" Then
                ' The equipment report takes a literal 0 after the dates, then the user id or an
                ' empty string, then the equipment id, and optionally the filter. The user is
                ' optional here even though the check above demands an equipment.
                strQuery = "Execute EquipmentMasterAuditTrail_Rpt '" & TranslateDateTime(qsrReportFromDate.Value) & "','" & TranslateDateTime(qsrReportToDate.Value) & "',0"
                If qsrUserName.SelectedIndex > 0 Then
                    strQuery = strQuery & ",'" & qsrUserName.SelectedItem.itemData & "'"
                Else
                    strQuery = strQuery & ",''"
                End If
                ' The check at the top guarantees an equipment index above 0, so SelectedItem is
                ' set here. The same holds for the alarm, email and SMS branches.
                strQuery = strQuery & ",'" & qsrEquipmentName.SelectedItem.itemData & "'"
                If qsrFilterParameter.Text <> String.Empty Then
                    strQuery = strQuery & ",'" & qsrFilterParameter.Text.Replace("'", "''") & "'"
                End If
            ElseIf strType = "A" Then
                ' Unlike the equipment branch, the alarm report always receives the filter
                ' argument, as an empty string when the box is blank. It is always followed by a
                ' trailing -1.
                strQuery = "Execute AlarmAuditTrail_rpt '" & TranslateDateTime(qsrReportFromDate.Value) & "','" & TranslateDateTime(qsrReportToDate.Value) & "',0"
                If qsrUserName.SelectedIndex > 0 Then
                    strQuery = strQuery & ",'" & qsrUserName.SelectedItem.itemData & "'"
                Else
                    strQuery = strQuery & ",''"
                End If
                strQuery = strQuery & ",'" & qsrEquipmentName.SelectedItem.itemData & "'"
                If qsrFilterParameter.Text <> String.Empty Then
                    strQuery = strQuery & ",'" & qsrFilterParameter.Text.Replace("'", "''") & "'"
                Else
                    strQuery = strQuery & ",''"
                End If
                strQuery = strQuery & ",-1"
            ElseIf strType = "EM" Then
                ' The email report has no user argument: dates, 0, equipment id, then the filter
                ' or an empty string.
                strQuery = "Execute EmailLog_Rpt '" & TranslateDateTime(qsrReportFromDate.Value) & "','" & TranslateDateTime(qsrReportToDate.Value) & "',0"
                strQuery = strQuery & ",'" & qsrEquipmentName.SelectedItem.itemData & "'"
                If qsrFilterParameter.Text <> String.Empty Then
                    strQuery = strQuery & ",'" & qsrFilterParameter.Text.Replace("'", "''") & "'"
                Else
                    strQuery = strQuery & ",''"
                End If
            ElseIf strType = "S" Then
                ' The SMS call has the same shape as the email call, plus a trailing -1.
                strQuery = "Execute SMSLog_Rpt '" & TranslateDateTime(qsrReportFromDate.Value) & "','" & TranslateDateTime(qsrReportToDate.Value) & "',0"
                strQuery = strQuery & ",'" & qsrEquipmentName.SelectedItem.itemData & "'"
                If qsrFilterParameter.Text <> String.Empty Then
                    strQuery = strQuery & ",'" & qsrFilterParameter.Text.Replace("'", "''") & "'"
                Else
                    strQuery = strQuery & ",''"
                End If
                strQuery = strQuery & ",-1"
            End If
            ' GetDataset returns a DataTable directly, so MyDataSet is never filled by this
            ' handler.
            MyDataTable = GetDataset((strQuery))
            If MyDataTable.Rows.Count > 0 Then
                ' Every export writes to the same path under the program folder, so the previous
                ' temporary workbook is removed first and each export replaces the last.
                If File.Exists(Application.StartupPath & "\Excel\TempExcel.xls") Then
                    File.Delete(Application.StartupPath & "\Excel\TempExcel.xls")
                End If
                CreateExcelFile(MyDataTable, Application.StartupPath & "\Excel\TempExcel.xls")
            Else
                ' An empty result shows a message and writes no file. The previous TempExcel.xls,
                ' if any, is left untouched in that case.
                MsgBox("No Records Found..".ToUpper, MsgBoxStyle.Information)
            End If
            Conn1.Close()
            MyDataSet.Dispose()
            MyDataTable.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            Conn1.Close()
            ' Runs on success, on failure and on the no-rows path. It clears the progress picture
            ' and label that CreateExcelFile switched on.
            PictureLoading.Visible = False
            lblExporting.Visible = False
            lblExporting.Text = ""
        End Try
    End Sub
    ''' <summary>
    ''' Writes dtExport into a new Excel workbook through COM interop. The header goes in row 1 and
    ''' the data starts at row 2. The workbook is saved in the older .xls format at FileName and
    ''' then opened with the system's default program. Which columns are written depends on strType.
    ''' The sheet is named after the current picker text, and the import methods read a sheet by
    ''' that same name.
    ''' </summary>
    Private Sub CreateExcelFile(ByVal dtExport As DataTable, ByVal FileName As String)
        ' The loading picture fills the form while the export runs. The label is brought in front
        ' of the picture so the percentage stays visible.
        lblExporting.Visible = True
        PictureLoading.Visible = True
        PictureLoading.Dock = DockStyle.Fill
        lblExporting.BringToFront()

        Dim iCol As Integer
        Dim connection1 As New SqlConnection()
        connection1.ConnectionString = strConnectionString

        Me.Cursor = Cursors.WaitCursor

        ' Creating ApplicationClass starts an Excel instance. The Finally block below always hands
        ' its COM reference to ReleaseObject, even when a step in between fails.
        Dim excelapp As New Microsoft.Office.Interop.Excel.ApplicationClass
        Dim xlBook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        ' iCol counts only the columns actually written, so the sheet columns stay contiguous even
        ' when source columns are skipped. iRow starts at 1 for the header and is advanced before
        ' each data row.
        iCol = 0
        Dim iRow As Integer = 1
        Try
            xlBook = excelapp.Workbooks.Add
            xlSheet = xlBook.ActiveSheet
            ' The header pass must use the same column test as the data pass below. Otherwise
            ' headers and values would fall out of line.
            For Each dcColumn As DataColumn In dtExport.Columns
                lblExporting.Text = "1 % Data Exported"
                Application.DoEvents()
                If strType = "U" Then
                    ' For the user log, only three kinds of column are kept: any name containing
                    ' "audittrailid" (for example UserMasterAuditTrailId), LogDateTime and
                    ' LogEvent. With columns UserMasterAuditTrailId, UserId, LogDateTime,
                    ' LogEvent, the sheet gets A = id, B = LogDateTime, C = LogEvent. That is the
                    ' layout the user import reads back.
                    If dcColumn.ColumnName.ToLower.Contains("AuditTrailId".ToLower) Or dcColumn.ColumnName.ToLower = "LogDateTime".ToLower Or dcColumn.ColumnName.ToLower = "LogEvent".ToLower Then
                        iCol = iCol + 1
                        ' Cells on the application addresses the active sheet, which is xlSheet in
                        ' the new workbook.
                        excelapp.Cells(iRow, iCol) = dcColumn.ColumnName
                    End If
                ElseIf strType = "E" Or strType = "A" Or strType = "S" Or strType = "EM" Then
                    ' For the other types, every column is kept except EquipmentMasterId,
                    ' EquipmentName and UserId. The empty Then branch is how the skip is
                    ' expressed.
                    If dcColumn.ColumnName.ToLower.ToString = "EquipmentMasterId".ToString.ToLower Or dcColumn.ColumnName.ToLower.ToString = "EquipmentName".ToString.ToLower Or dcColumn.ColumnName.ToLower.ToString = "UserId".ToString.ToLower Then
                    Else
                        iCol = iCol + 1
                        excelapp.Cells(iRow, iCol) = dcColumn.ColumnName
                    End If
                End If
            Next
            ' Each DataRow becomes one sheet row, starting at row 2.
            For Each dr As DataRow In dtExport.Rows

                ' The percentage uses iRow before it is advanced, so it counts rows already
                ' written. With 4 rows, it reads 25, 50, 75 and 100; N0 rounds, so 1 row in 3
                ' shows as 33.
                lblExporting.Text = ((iRow * 100) / dtExport.Rows.Count).ToString("N0") & " % Data Exported"
                ' Hides the loading picture once more than 98 percent is reached. With 4 rows,
                ' that happens on the last row (100 > 98).
                If ((iRow * 100) / dtExport.Rows.Count) > 98 Then
                    PictureLoading.Dock = DockStyle.None
                    PictureLoading.Visible = False
                End If

                iRow = iRow + 1
                ' Column numbering restarts at 1 for every row so each value lines up under its
                ' header.
                iCol = 0
                For Each dc As DataColumn In dtExport.Columns
                    ' DoEvents for each cell keeps the form painting and the label updating during
                    ' a long export.
                    Application.DoEvents()
                    If strType = "U" Then
                        If dc.ColumnName.ToLower.Contains("AuditTrailId".ToLower) Or dc.ColumnName.ToLower = "LogDateTime".ToLower Or dc.ColumnName.ToLower = "LogEvent".ToLower Then
                            iCol = iCol + 1
                            If dc.ColumnName.ToLower = "LogDateTime".ToLower Then
                                ' LogDateTime is written as formatted text with a three-letter
                                ' month, not as an Excel date value. The user import later passes
                                ' it to TranslateDateTime as it comes back.
                                excelapp.Cells(iRow, iCol) = CDate(dr(dc.ColumnName)).ToString("yyyy-MMM-dd HH:mm:ss")
                            Else
                                excelapp.Cells(iRow, iCol) = dr(dc.ColumnName)
                            End If
                            ' AutoFit runs after each written cell, so the column width follows
                            ' the widest value seen so far.
                            xlSheet.Columns(iCol).AutoFit()
                        End If
                    ElseIf strType = "E" Or strType = "A" Or strType = "S" Or strType = "EM" Then
                        If dc.ColumnName.ToLower.ToString = "EquipmentMasterId".ToString.ToLower Or dc.ColumnName.ToLower.ToString = "EquipmentName".ToString.ToLower Or dc.ColumnName.ToLower.ToString = "UserId".ToString.ToLower Then
                        Else
                            iCol = iCol + 1
                            ' The test is case-sensitive. A column named DateTime or
                            ' AlarmLogDateTime is formatted, but a name spelled with a lower-case
                            ' t, such as AckDatetime, takes the general branch and is written as
                            ' stored.
                            If dc.ColumnName.Contains("DateTime") Then
                                If IsDBNull(dr(dc.ColumnName)) Then
                                    excelapp.Cells(iRow, iCol) = String.Empty
                                Else
                                    excelapp.Cells(iRow, iCol) = CDate(dr(dc.ColumnName)).ToString("yyyy-MMM-dd HH:mm:ss")
                                End If
                            ElseIf dc.ColumnName.ToLower.ToString = "loginname" Or dc.ColumnName.ToLower.ToString = "username" Then
                                If IsDBNull(dr(dc.ColumnName)) Then
                                    excelapp.Cells(iRow, iCol) = String.Empty
                                Else
                                    ' An empty string is written as is, so Decrypt is never called
                                    ' with empty text.
                                    If dr(dc.ColumnName) = String.Empty Then
                                        excelapp.Cells(iRow, iCol) = String.Empty
                                    Else
                                        excelapp.Cells(iRow, iCol) = clsCryptography.Decrypt(CStr(dr(dc.ColumnName)))
                                    End If
                                End If
                            Else
                                If IsDBNull(dr(dc.ColumnName)) Then
                                    excelapp.Cells(iRow, iCol) = String.Empty
                                Else
                                    excelapp.Cells(iRow, iCol) = dr(dc.ColumnName)
                                End If
                            End If
                            ' Same per-cell AutoFit as in the user branch.
                            xlSheet.Columns(iCol).AutoFit()
                        End If
                    End If
                Next
            Next
            ' The sheet is activated and selected so that the window settings below apply to it.
            xlSheet.Activate()
            xlSheet.Select()
            ' Splitting below row 1 and freezing keeps the header row in view while scrolling.
            xlSheet.Application.ActiveWindow.SplitRow = 1
            xlSheet.Application.ActiveWindow.FreezePanes = True
            xlSheet.Range("A1").EntireRow.Font.Bold = True
            ' Locked takes effect only if the sheet is later protected; nothing here protects it.
            xlSheet.Range("A1").EntireRow.Locked = True
            ' The sheet takes the picker's display text. The import methods select from "[" &
            ' picker text & "$]", so a file re-imports only while the same user or equipment is
            ' chosen. Excel rejects sheet names longer than 31 characters or containing characters
            ' such as / or :. That makes this assignment throw and the generic error message
            ' appear.
            If strType = "U" Then
                xlSheet.Name = qsrUserName.Text
            ElseIf strType = "E" Or strType = "A" Or strType = "S" Or strType = "EM" Then
                xlSheet.Name = qsrEquipmentName.Text
            End If
            ' xlWorkbookNormal saves in the Excel 97-2003 format, which matches the "Excel 8.0"
            ' Jet provider the import methods use to read the file back.
            xlBook.SaveAs(FileName, Microsoft.Office.Interop.Excel.XlFileFormat.xlWorkbookNormal, _
                    Type.Missing, Type.Missing, Type.Missing, Type.Missing, _
                    Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange, _
                    Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing)
            xlBook.Close()
            ' Quit closes the Excel instance before the file is reopened below. The COM reference
            ' itself is released in Finally.
            excelapp.Quit()
            lblExporting.Text = "Data Exported Successfully"
            Application.DoEvents()
            ' Process.Start with a file path opens the saved workbook in whatever program the
            ' system associates with .xls.
            System.Diagnostics.Process.Start(FileName)
        Catch ex As Exception
            ' The exception detail is not shown, only a fixed message. Cleanup still runs in
            ' Finally.
            MessageBox.Show("There was an error creating the Excel file", "Error Creating File", MessageBoxButtons.OK)
        Finally
            ' Each ReleaseObject call ignores its own errors, so a workbook or sheet that is still
            ' Nothing after an early failure does not stop the remaining releases.
            ReleaseObject(excelapp)
            ReleaseObject(xlBook)
            ReleaseObject(xlSheet)
            excelapp = Nothing
            xlBook = Nothing
            xlSheet = Nothing
            iCol = Nothing
            iRow = Nothing
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Calls Marshal.ReleaseComObject to drop this runtime's reference to a COM object and then
    ''' forces a garbage collection. Any exception, including one for a Nothing argument, is
    ''' swallowed so callers can release objects one after another in a Finally block.
    ''' </summary>
    Private Sub ReleaseObject(ByVal obj As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
        Catch ex As Exception
        Finally
            ' obj is passed ByVal, so this clears only the local copy. CreateExcelFile sets its
            ' own variables to Nothing itself after each call.
            obj = Nothing
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Asks for an .xls file and passes its path to the import method for the current strType. Any
    ''' exception from the import is swallowed by the empty Catch, and the progress indicators are
    ''' cleared afterwards either way. This also covers imports that exit early without hiding them.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim FileName As String
        Try
            If strType = "U" Then
                ' Every import needs a real pick, because its sheet name and, for inserts, its
                ' equipment id come from the chosen picker entry.
                If qsrUserName.SelectedIndex <= 0 Then
                    MsgBox("Please Select Login Name", MsgBoxStyle.Information)
                    qsrUserName.Focus()
                    Exit Sub
                End If
            Else
                If qsrEquipmentName.SelectedIndex <= 0 Then
                    MsgBox("Please Select Device", MsgBoxStyle.Information)
                    qsrEquipmentName.Focus()
                    Exit Sub
                End If
            End If
            OpenFileDialog1.InitialDirectory = Application.StartupPath & "\Excel"
            ' Clearing FileName first means a cancelled dialog leaves it empty, which the test
            ' below treats as no file chosen.
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
            If OpenFileDialog1.FileName <> "" Then
                FileName = OpenFileDialog1.FileName
                If strType = "U" Then
                    Call GetUserAuditTrailFromExcel(FileName)
                ElseIf strType = "E" Then
                    Call GetEquipmentAuditTrailFromExcel(FileName)
                ElseIf strType = "A" Then
                    Call GetEquipmentAlarmAuditTrailFromExcel(FileName)
                ElseIf strType = "EM" Then
                    Call GetEmailAuditTrailFromExcel(FileName)
                ElseIf strType = "S" Then
                    Call GetSMSAuditTrailFromExcel(FileName)
                End If
            Else
                MsgBox("Please Select Excel File ..")
            End If
        Catch ex As Exception
        End Try
        PictureLoading.Visible = False
        lblExporting.Visible = False
        lblExporting.Text = ""
    End Sub
    ''' <summary>
    ''' Reads the sheet named after the chosen user from the .xls file. It updates existing
    ''' UserMasterAuditTrail rows for that user, one row at a time, and never inserts. Rows that
    ''' cannot be applied are copied into a table with the sheet's columns and shown in the grid
    ''' afterwards. The column names it reads (UserMasterAuditTrailId, LogDateTime, LogEvent) come
    ''' from the header row that CreateExcelFile writes.
    ''' </summary>
    Public Sub GetUserAuditTrailFromExcel(ByVal a_sFilepath As String)
        lblExporting.Visible = True
        PictureLoading.Visible = True
        PictureLoading.Dock = DockStyle.Fill
        lblExporting.BringToFront()
        Dim MyConnection As System.Data.OleDb.OleDbConnection
        Dim DtSet As System.Data.DataSet
        Dim MyCommand As System.Data.OleDb.OleDbDataAdapter
        Dim strSQL, dtStr, strDeviceId As String
        Dim ConnStr As String
        DtSet = New System.Data.DataSet
        Dim dt As DataTable
        strSQL = ""
        ' The Jet 4.0 provider with "Excel 8.0" reads .xls workbooks. By default it takes the
        ' first sheet row as column names, which is why the exported header row matters.
        ConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source='" & a_sFilepath & "';Extended Properties=Excel 8.0;"
        MyConnection = New System.Data.OleDb.OleDbConnection(ConnStr)
        'Open Connection Object
        Try
            ' If the file cannot be opened, a message is shown and the method returns. The
            ' progress indicators switched on above are cleared by cmdSave_Click afterwards.
            MyConnection.Open()
        Catch oleEx As OleDb.OleDbException
            MsgBox(oleEx.Message, MsgBoxStyle.Information)
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Exit Sub
        End Try
        'Check The Schema is Proper.
        dt = New DataTable()
        dt = MyConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, Nothing)
        If Not dt Is Nothing OrElse dt.Rows.Count > 0 Then
            Try
                ' The sheet name is the picker text followed by $, the Jet form for a whole
                ' worksheet.
                MyCommand = New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM [" & qsrUserName.Text & "$]", MyConnection)
                MyCommand.Fill(DtSet, "" & qsrUserName.Text & "$")
                If DtSet.Tables(0).Rows.Count > 0 Then
                    ' Copy and then Clear keep the sheet's column schema with no rows. The result
                    ' collects rejected rows with their original values through ImportRow.
                    Dim dtNotImported As DataTable = DtSet.Tables(0).Copy()
                    dtNotImported.Rows.Clear()
                    lblExporting.Text = "1 % Data Imported"
                    Application.DoEvents()
                    For k As Integer = 0 To DtSet.Tables(0).Rows.Count - 1
                        Try
                            ' The percentage uses k from 0, so it counts rows finished before this
                            ' one. With 4 rows, it reads 0, 25, 50, 75.
                            lblExporting.Text = ((k * 100) / DtSet.Tables(0).Rows.Count).ToString("N0") & " % Data Imported"
                            ' The picture is hidden only when (k*100)/N exceeds 98 on some row,
                            ' which needs more than 50 rows. With 100 rows, it happens at k = 99
                            ' (99 > 98); with 4 rows, the last step is 75 and the picture stays
                            ' until cmdSave_Click hides it.
                            If ((k * 100) / DtSet.Tables(0).Rows.Count) > 98 Then
                                PictureLoading.Dock = DockStyle.None
                                PictureLoading.Visible = False
                            End If
                            ' A row with an empty id or empty LogEvent goes to the not-imported
                            ' table and is not sent to the database.
                            If DtSet.Tables(0).Rows(k)("UserMasterAuditTrailId").ToString = "" Or DtSet.Tables(0).Rows(k)("LogEvent").ToString = "" Then
                                dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                            Else
                                Try
                                    ' The UPDATE matches on both the selected user's id and the
                                    ' row id, so a row whose id belongs to another user does not
                                    ' match here. CLng throws on a non-numeric id, which the Catch
                                    ' below turns into a rejected row.
                                    strSQL = "Update UserMasterAuditTrail Set LogDateTime='" & TranslateDateTime(DtSet.Tables(0).Rows(k)("LogDateTime")) & "',LogEvent='" & DtSet.Tables(0).Rows(k)("LogEvent").ToString.Replace("'", "''") & "' Where UserId=" & qsrUserName.SelectedItem.itemData & " and UserMasterAuditTrailId = " & CLng(DtSet.Tables(0).Rows(k)("UserMasterAuditTrailId")).ToString
                                Catch ex As Exception
                                    ' Rejects only this row and moves on; Continue For skips the
                                    ' UpdateTableQuery call below.
                                    dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                                    Continue For
                                End Try
                                ' UpdateTableQuery returning False marks the row as not imported.
                                ' The user can then stop the loop or go on to the next row.
                                If UpdateTableQuery(strSQL) = False Then
                                    dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                                    ' Choosing No leaves the loop early. The grid still shows the
                                    ' rows rejected so far, and the success message below still
                                    ' appears.
                                    If MsgBox("ERROR IMPORTING DATA FOR RECORD " & Convert.ToDateTime(DtSet.Tables(0).Rows(k)("LogDateTime")).ToString("yyyy-MMM-dd HH:mm:ss") & " YOU WANT TO CONTINUE", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                        Exit For
                                    End If
                                End If
                            End If
                        Catch myerror As Exception
                            ' Any other error in a row, such as a missing expected column, ends
                            ' the whole import at once. The not-imported grid is not shown and no
                            ' success message appears.
                            MsgBox("Invalid Excel Sheet", MsgBoxStyle.Information)
                            MyConnection.Close()
                            Exit Sub
                        End Try
                    Next
                    ' The grid shows the rejected rows. Columns 0 to 2 are sized for the id, date
                    ' and text columns of the exported layout.
                    grdGrid.DataSource = dtNotImported
                    grdGrid.Columns(0).Width = 50
                    grdGrid.Columns(0).HeaderText = "Id"
                    grdGrid.Columns(1).Width = 150
                    grdGrid.Columns(2).Width = 400
                    lblExporting.Text = "Data Imported Successfully"
                    Application.DoEvents()
                    MsgBox("Record Saved Successfully", MsgBoxStyle.Information)
                Else
                    MsgBox("No Recoeds Found", MsgBoxStyle.Information)
                End If
            Catch myerror As Exception
                MsgBox("Please Select valid Excel Sheet", MsgBoxStyle.Information)
            End Try
        End If
        ' Reached on the normal path and after the outer sheet error. The early Exit Sub in the
        ' row handler closes the connection itself.
        DtSet.Dispose()
        MyConnection.Close()
    End Sub
    ''' <summary>
    ''' Imports the equipment audit sheet named after the chosen equipment. Each row is resolved to
    ''' a user id through its LoginName. A row with a nonzero EquipmentMasterAuditTrailId updates
    ''' that row; a row with id 0 is inserted under the chosen equipment with the next id above the
    ''' table's current maximum. Rejects are collected and shown in the grid as in the user import.
    ''' </summary>
    Public Sub GetEquipmentAuditTrailFromExcel(ByVal a_sFilepath As String)
        lblExporting.Visible = True
        PictureLoading.Visible = True
        PictureLoading.Dock = DockStyle.Fill
        lblExporting.BringToFront()
        Dim MyConnection As System.Data.OleDb.OleDbConnection
        Dim DtSet As System.Data.DataSet
        Dim MyCommand As System.Data.OleDb.OleDbDataAdapter
        Dim strSQL, dtStr, strDeviceId As String
        Dim ConnStr As String
        Dim LoginId As Long
        DtSet = New System.Data.DataSet
        Dim dt As DataTable
        strSQL = ""
        LoginId = 0
        ConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source='" & a_sFilepath & "';Extended Properties=Excel 8.0;"
        MyConnection = New System.Data.OleDb.OleDbConnection(ConnStr)
        'Open Connection Object
        Try
            MyConnection.Open()
        Catch oleEx As OleDb.OleDbException
            MsgBox(oleEx.Message, MsgBoxStyle.Information)
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Exit Sub
        End Try
        'Check The Schema is Proper.
        dt = New DataTable()
        dt = MyConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, Nothing)
        If Not dt Is Nothing OrElse dt.Rows.Count > 0 Then
            Try
                MyCommand = New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM [" & qsrEquipmentName.Text & "$]", MyConnection)
                MyCommand.Fill(DtSet, "" & qsrEquipmentName.Text & "$")
                If DtSet.Tables(0).Rows.Count > 0 Then
                    Dim dtNotImported As DataTable = DtSet.Tables(0).Copy()
                    dtNotImported.Rows.Clear()
                    lblExporting.Text = "1 % Data Imported"
                    Application.DoEvents()
                    For k As Integer = 0 To DtSet.Tables(0).Rows.Count - 1
                        Try
                            lblExporting.Text = ((k * 100) / DtSet.Tables(0).Rows.Count).ToString("N0") & " % Data Imported"
                            If ((k * 100) / DtSet.Tables(0).Rows.Count) > 98 Then
                                PictureLoading.Dock = DockStyle.None
                                PictureLoading.Visible = False
                            End If
                            ' LoginName is resolved to a user id for every row. A result of 0
                            ' rejects the row on the next line, so every equipment row must name a
                            ' known login.
                            LoginId = GetUserIdfromLoginName(DtSet.Tables(0).Rows(k)("LoginName"))
                            ' Empty id, empty date or an unresolved login puts the row in the
                            ' not-imported table without touching the database.
                            If DtSet.Tables(0).Rows(k)("EquipmentMasterAuditTrailId").ToString = "" Or DtSet.Tables(0).Rows(k)("LogDateTime").ToString = "" Or LoginId = 0 Then
                                dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                            Else
                                Try
                                    ' The id cell is compared as an object under late binding.
                                    ' Text that is not a number throws, and the Catch below turns
                                    ' that into a rejected row.
                                    If DtSet.Tables(0).Rows(k)("EquipmentMasterAuditTrailId") <> 0 Then
                                        ' DBNull cells become empty strings, either through IIf or
                                        ' through concatenating the cell with String.Empty. The
                                        ' UPDATE rewrites date, parameter, old and new values,
                                        ' comments and user, and matches on the audit trail id
                                        ' alone.
                                        strSQL = "Update EquipmentMasterAuditTrail Set AuditTrailDate='" & TranslateDateTime(DtSet.Tables(0).Rows(k)("LogDateTime")) & "'" & ", Parameter='" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("Parameter")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("Parameter") & String.Empty)) & "'" & " ,ParameterOldValue='" & ReplaceStr1(IIf(IsDBNull(DtSet.Tables(0).Rows(k)("OldValue")), String.Empty, DtSet.Tables(0).Rows(k)("OldValue") & String.Empty)) & "'" & ",ParameterNewValue='" & ReplaceStr1(IIf(IsDBNull(DtSet.Tables(0).Rows(k)("ParameterNewValue")), String.Empty, DtSet.Tables(0).Rows(k)("ParameterNewValue"))) & "'" & " ,Comments='" & ReplaceStr1(IIf(IsDBNull(DtSet.Tables(0).Rows(k)("Comments")), String.Empty, DtSet.Tables(0).Rows(k)("Comments") & String.Empty)) & "'" & ", UserId = " & LoginId.ToString & " Where EquipmentMasterAuditTrailId = " & CLng(DtSet.Tables(0).Rows(k)("EquipmentMasterAuditTrailId")).ToString
                                    Else
                                        Dim lngNewId As Long = 0
                                        ' The new id is computed again for each zero-id row after
                                        ' the previous row's statement has run. If the current
                                        ' maximum is 120, the first new row gets 121 and the next
                                        ' gets 122.
                                        lngNewId = GetMaxIdOfGivenTable("EquipmentMasterAuditTrail", "EquipmentMasterAuditTrailId", "") + 1
                                        ' The equipment id comes from the picker, not from the
                                        ' sheet, since the export leaves out EquipmentMasterId.
                                        strSQL = " insert into EquipmentMasterAuditTrail(EquipmentMasterAuditTrailId,EquipmentMasterId,AuditTrailDate,Parameter,ParameterOldValue,ParameterNewValue,Comments,UserId) " & _
                                                 " values (" & lngNewId & "," & qsrEquipmentName.SelectedItem.ItemData & ",'" & (TranslateDateTime(DtSet.Tables(0).Rows(k)("LogDateTime"))) & "','" & ReplaceStr1(DtSet.Tables(0).Rows(k)("Parameter") & String.Empty) & "','" & ReplaceStr1(DtSet.Tables(0).Rows(k)("OldValue") & String.Empty) & "','" & ReplaceStr1(DtSet.Tables(0).Rows(k)("ParameterNewValue") & String.Empty) & "','" & ReplaceStr1(DtSet.Tables(0).Rows(k)("Comments") & String.Empty) & "'," & LoginId.ToString & ")"
                                    End If
                                Catch ex As Exception
                                    dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                                    Continue For
                                End Try
                                If UpdateTableQuery(strSQL) = False Then
                                    dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                                    If MsgBox("ERROR IMPORTING DATA FOR RECORD " & Convert.ToDateTime(DtSet.Tables(0).Rows(k)("LogDateTime")).ToString("yyyy-MMM-dd HH:mm:ss") & " YOU WANT TO CONTINUE", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                        Exit For
                                    End If
                                End If
                            End If
                        Catch myerror As Exception
                            MsgBox("Invalid Excel Sheet", MsgBoxStyle.Information)
                            MyConnection.Close()
                            Exit Sub
                        End Try
                    Next
                    grdGrid.DataSource = dtNotImported
                    grdGrid.Columns(0).Width = 50
                    grdGrid.Columns(0).HeaderText = "Id"
                    grdGrid.Columns(1).Width = 150
                    grdGrid.Columns(2).Width = 400
                    lblExporting.Text = "Data Imported Successfully"
                    Application.DoEvents()
                    MsgBox("Record Saved Successfully", MsgBoxStyle.Information)
                Else
                    MsgBox("No Recoeds Found", MsgBoxStyle.Information)
                End If
            Catch myerror As Exception
                MsgBox("Please Select valid Excel Sheet", MsgBoxStyle.Information)
            End Try
        End If
        DtSet.Dispose()
        MyConnection.Close()
    End Sub
    ''' <summary>
    ''' Imports the alarm audit sheet for the chosen equipment. The acknowledging user is looked up
    ''' from the UserName column and stored as NULL when the cell is empty or the name does not
    ''' resolve. Rows with a nonzero EquipmentMasterAlarmAuditTrailId update that row; zero-id rows
    ''' are inserted with the next id after the table's maximum. Unlike the equipment import, a
    ''' missing user does not reject a row.
    ''' </summary>
    Public Sub GetEquipmentAlarmAuditTrailFromExcel(ByVal a_sFilepath As String)
        lblExporting.Visible = True
        PictureLoading.Visible = True
        PictureLoading.Dock = DockStyle.Fill
        lblExporting.BringToFront()
        Dim MyConnection As System.Data.OleDb.OleDbConnection
        Dim DtSet As System.Data.DataSet
        Dim MyCommand As System.Data.OleDb.OleDbDataAdapter
        Dim UserId As Long
        Dim strSQL, dtStr, strDeviceId As String
        Dim ConnStr As String
        Dim AckUserId As Long
        DtSet = New System.Data.DataSet
        Dim dt As DataTable
        strSQL = ""
        AckUserId = 0
        UserId = 0
        ConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source='" & a_sFilepath & "';Extended Properties=Excel 8.0;"
        MyConnection = New System.Data.OleDb.OleDbConnection(ConnStr)
        'Open Connection Object
        Try
            MyConnection.Open()
        Catch oleEx As OleDb.OleDbException
            MsgBox(oleEx.Message, MsgBoxStyle.Information)
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Exit Sub
        End Try
        'Check The Schema is Proper.
        dt = New DataTable()
        dt = MyConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, Nothing)
        If Not dt Is Nothing OrElse dt.Rows.Count > 0 Then
            Try
                MyCommand = New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM [" & qsrEquipmentName.Text & "$]", MyConnection)
                MyCommand.Fill(DtSet, "" & qsrEquipmentName.Text & "$")
                If DtSet.Tables(0).Rows.Count > 0 Then
                    Dim dtNotImported As DataTable = DtSet.Tables(0).Copy()
                    dtNotImported.Rows.Clear()
                    lblExporting.Text = "1 % Data Imported"
                    Application.DoEvents()
                    For k As Integer = 0 To DtSet.Tables(0).Rows.Count - 1
                        Try
                            lblExporting.Text = ((k * 100) / DtSet.Tables(0).Rows.Count).ToString("N0") & " % Data Imported"
                            If ((k * 100) / DtSet.Tables(0).Rows.Count) > 98 Then
                                PictureLoading.Dock = DockStyle.None
                                PictureLoading.Visible = False
                            End If
                            ' A DBNull LoginName gives 0 without calling GetUserIdfromLoginName.
                            If Not IsDBNull(DtSet.Tables(0).Rows(k)("LoginName")) Then
                                UserId = GetUserIdfromLoginName(DtSet.Tables(0).Rows(k)("LoginName"))
                            Else
                                UserId = 0
                            End If
                            ' UserName is the acknowledging user. Its id, or 0, decides whether
                            ' AckUserId is written as a number or as NULL.
                            If Not IsDBNull(DtSet.Tables(0).Rows(k)("UserName")) Then
                                AckUserId = GetUserIdfromLoginName(DtSet.Tables(0).Rows(k)("UserName"))
                            Else
                                AckUserId = 0
                            End If
                            ' Only an empty id or an empty AlarmLogDateTime rejects the row here.
                            If DtSet.Tables(0).Rows(k)("EquipmentMasterAlarmAuditTrailId").ToString = "" Or DtSet.Tables(0).Rows(k)("AlarmLogDateTime").ToString = "" Then
                                dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                            Else
                                Try
                                    If DtSet.Tables(0).Rows(k)("EquipmentMasterAlarmAuditTrailId") <> 0 Then
                                        ' AckUserId 0 and an empty AckDatetime are written as
                                        ' unquoted NULL. An empty ReviewedApprovedStatus becomes
                                        ' '0'. The update matches on the alarm audit id alone.
                                        strSQL = "Update EquipmentMasterAlarmAuditTrail Set AlarmLogDateTime='" & TranslateDateTime(DtSet.Tables(0).Rows(k)("AlarmLogDateTime")) & "'" & ", AlarmEvent='" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("AlarmEvent")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("AlarmEvent") & String.Empty)) & "'" & " ,AckUserId=" & IIf(AckUserId = 0, "NULL", AckUserId.ToString) & "" & " ,AckDatetime=" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("AckDatetime")), "NULL", "'" & TranslateDateTime(DtSet.Tables(0).Rows(k)("AckDatetime")) & "'") & ", AckComments='" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("AckComments")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("AckComments") & String.Empty)) & "'" & ", ReviewedApprovedStatus='" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("ReviewedApprovedStatus")), 0, ReplaceStr1(DtSet.Tables(0).Rows(k)("ReviewedApprovedStatus"))) & "'" & " Where EquipmentMasterAlarmAuditTrailId = " & CLng(DtSet.Tables(0).Rows(k)("EquipmentMasterAlarmAuditTrailId")).ToString
                                    Else
                                        Dim lngNewId As Long = 0
                                        lngNewId = GetMaxIdOfGivenTable("EquipmentMasterAlarmAuditTrail", "EquipmentMasterAlarmAuditTrailId", "") + 1
                                        ' The insert uses the same NULL rules as the update, with
                                        ' the new id from the table maximum plus one and the
                                        ' equipment from the picker.
                                        strSQL = " insert into EquipmentMasterAlarmAuditTrail(EquipmentMasterAlarmAuditTrailId,EquipmentMasterId,AlarmLogDateTime,AlarmEvent,AckUserId,AckDatetime,AckComments,ReviewedApprovedStatus) " & _
                                               " values (" & lngNewId & "," & qsrEquipmentName.SelectedItem.ItemData & ",'" & TranslateDateTime(DtSet.Tables(0).Rows(k)("AlarmLogDateTime")) & "','" & ReplaceStr1(DtSet.Tables(0).Rows(k)("AlarmEvent") & String.Empty) & "'," & IIf(AckUserId = 0, "NULL", AckUserId.ToString) & "" & "," & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("AckDatetime")), "NULL", "'" & TranslateDateTime(DtSet.Tables(0).Rows(k)("AckDatetime")) & "'") & ",'" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("AckComments")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("AckComments") & String.Empty)) & "','" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("ReviewedApprovedStatus")), 0, ReplaceStr1(DtSet.Tables(0).Rows(k)("ReviewedApprovedStatus"))) & "')"
                                    End If
                                Catch ex As Exception
                                    dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                                    Continue For
                                End Try
                                If UpdateTableQuery(strSQL) = False Then
                                    dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                                    If MsgBox("ERROR IMPORTING DATA FOR RECORD " & Convert.ToDateTime(DtSet.Tables(0).Rows(k)("AlarmLogDateTime")).ToString("yyyy-MMM-dd HH:mm:ss") & " YOU WANT TO CONTINUE", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                        Exit For
                                    End If
                                End If
                            End If
                        Catch myerror As Exception
                            MsgBox("Invalid Excel Sheet", MsgBoxStyle.Information)
                            MyConnection.Close()
                            Exit Sub
                        End Try
                    Next
                    grdGrid.DataSource = dtNotImported
                    grdGrid.Columns(0).Width = 50
                    grdGrid.Columns(0).HeaderText = "Id"
                    grdGrid.Columns(1).Width = 150
                    grdGrid.Columns(2).Width = 400
                    lblExporting.Text = "Data Imported Successfully"
                    Application.DoEvents()
                    MsgBox("Record Saved Successfully", MsgBoxStyle.Information)
                Else
                    MsgBox("No Recoeds Found", MsgBoxStyle.Information)
                End If
            Catch myerror As Exception
                MsgBox("Please Select valid Excel Sheet", MsgBoxStyle.Information)
            End Try
        End If
        DtSet.Dispose()
        MyConnection.Close()
    End Sub
    ''' <summary>
    ''' Imports the SMS log sheet for the chosen equipment. The status text is mapped to a number;
    ''' rows with a nonzero SMSLogId update that log row, and rows with id 0 are inserted under the
    ''' chosen equipment. On an outer failure, the exception text is added to the message.
    ''' </summary>
    Public Sub GetSMSAuditTrailFromExcel(ByVal a_sFilepath As String)
        lblExporting.Visible = True
        PictureLoading.Visible = True
        PictureLoading.Dock = DockStyle.Fill
        lblExporting.BringToFront()
        Dim MyConnection As System.Data.OleDb.OleDbConnection
        Dim DtSet As System.Data.DataSet
        Dim MyCommand As System.Data.OleDb.OleDbDataAdapter
        Dim UserId As Long
        Dim strSQL, dtStr, strDeviceId As String
        Dim ConnStr As String
        Dim flag As Integer
        DtSet = New System.Data.DataSet
        Dim dt As DataTable
        strSQL = ""
        UserId = 0
        flag = 0

        ConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source='" & a_sFilepath & "';Extended Properties=Excel 8.0;"
        MyConnection = New System.Data.OleDb.OleDbConnection(ConnStr)
        'Open Connection Object
        Try
            MyConnection.Open()
        Catch oleEx As OleDb.OleDbException
            MsgBox(oleEx.Message, MsgBoxStyle.Information)
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Exit Sub
        End Try
        'Check The Schema is Proper.
        dt = New DataTable()
        dt = MyConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, Nothing)
        If Not dt Is Nothing OrElse dt.Rows.Count > 0 Then
            Try
                MyCommand = New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM [" & qsrEquipmentName.Text & "$]", MyConnection)
                MyCommand.Fill(DtSet, "" & qsrEquipmentName.Text & "$")
                If DtSet.Tables(0).Rows.Count > 0 Then
                    Dim dtNotImported As DataTable = DtSet.Tables(0).Copy()
                    dtNotImported.Rows.Clear()
                    lblExporting.Text = "1 % Data Imported"
                    Application.DoEvents()
                    For k As Integer = 0 To DtSet.Tables(0).Rows.Count - 1
                        Try
                            lblExporting.Text = ((k * 100) / DtSet.Tables(0).Rows.Count).ToString("N0") & " % Data Imported"
                            If ((k * 100) / DtSet.Tables(0).Rows.Count) > 98 Then
                                PictureLoading.Dock = DockStyle.None
                                PictureLoading.Visible = False
                            End If

                            ' Rows with an empty SMSLogId or SMSDateTime are rejected without a
                            ' database call.
                            If DtSet.Tables(0).Rows(k)("SMSLogId").ToString = "" Or DtSet.Tables(0).Rows(k)("SMSDateTime").ToString = "" Then
                                dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                            Else
                                Try
                                    ' The status text is compared after UCase, so "sent" and
                                    ' "Sent" both give 1. PENDING gives 0, SENT 1, FAILED 2, and
                                    ' any other text also falls back to 0.
                                    If UCase(DtSet.Tables(0).Rows(k)("SMSStatus")) = "PENDING" Then
                                        flag = 0
                                    ElseIf UCase(DtSet.Tables(0).Rows(k)("SMSStatus")) = "SENT" Then
                                        flag = 1
                                    ElseIf UCase(DtSet.Tables(0).Rows(k)("SMSStatus")) = "FAILED" Then
                                        flag = 2
                                    Else
                                        flag = 0
                                    End If
                                    ' A nonzero id rewrites date, mobile user name, mobile number,
                                    ' message and status of that SMSLog row.
                                    If DtSet.Tables(0).Rows(k)("SMSLogId") <> 0 Then
                                        strSQL = "Update SMSLog Set SMSDateTime='" & TranslateDateTime(DtSet.Tables(0).Rows(k)("SMSDateTime")) & "'" & ", MobileUserName='" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("MobileUserName")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("MobileUserName"))) & "'" & ", MobileNo='" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("MobileNo")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("MobileNo"))) & "'" & ", SMSMessage='" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("SMSMessage")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("SMSMessage"))) & "'" & ", SMSStatus=" & flag & " Where SMSLogId = " & CLng(DtSet.Tables(0).Rows(k)("SMSLogId")).ToString
                                    Else
                                        ' The insert supplies no SMSLogId value, so zero-id rows
                                        ' are added without computing an id here.
                                        strSQL = " insert into SMSLog(EquipmentMasterId,SMSDateTime,MobileUserName,MobileNo,SMSMessage,SMSStatus) " & _
                                              " values (" & qsrEquipmentName.SelectedItem.ItemData & ",'" & (TranslateDateTime(DtSet.Tables(0).Rows(k)("SMSDateTime"))) & "','" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("MobileUserName")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("MobileUserName"))) & "','" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("MobileNo")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("MobileNo"))) & "','" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("SMSMessage")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("SMSMessage"))) & "','" & flag & "')"
                                    End If
                                Catch ex As Exception
                                    dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                                    Continue For
                                End Try
                                If UpdateTableQuery(strSQL) = False Then
                                    dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                                    If MsgBox("ERROR IMPORTING DATA FOR RECORD " & Convert.ToDateTime(DtSet.Tables(0).Rows(k)("SMSDateTime")).ToString("yyyy-MMM-dd HH:mm:ss") & " YOU WANT TO CONTINUE", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                        Exit For
                                    End If
                                End If
                            End If
                        Catch myerror As Exception
                            MsgBox("Invalid Excel Sheet", MsgBoxStyle.Information)
                            MyConnection.Close()
                            Exit Sub
                        End Try
                    Next
                    grdGrid.DataSource = dtNotImported
                    grdGrid.Columns(0).Width = 50
                    grdGrid.Columns(0).HeaderText = "Id"
                    grdGrid.Columns(1).Width = 150
                    grdGrid.Columns(2).Width = 400
                    lblExporting.Text = "Data Imported Successfully"
                    Application.DoEvents()
                    MsgBox("Record Saved Successfully", MsgBoxStyle.Information)
                Else
                    MsgBox("No Recoeds Found", MsgBoxStyle.Information)
                End If
            Catch myerror As Exception
                MsgBox("Please Select valid Excel Sheet" & vbCrLf & myerror.Message, MsgBoxStyle.Information)
            End Try
        End If
        DtSet.Dispose()
        MyConnection.Close()
    End Sub
    ''' <summary>
    ''' Imports the email log sheet for the chosen equipment. The status text maps to 0, 1 or 2 as
    ''' in the SMS import; nonzero EmailLogId rows are updated, and zero-id rows are inserted under
    ''' the chosen equipment with no id supplied. Rejected rows are listed in the grid.
    ''' </summary>
    Public Sub GetEmailAuditTrailFromExcel(ByVal a_sFilepath As String)
        lblExporting.Visible = True
        PictureLoading.Visible = True
        PictureLoading.Dock = DockStyle.Fill
        lblExporting.BringToFront()
        Dim MyConnection As System.Data.OleDb.OleDbConnection
        Dim DtSet As System.Data.DataSet
        Dim MyCommand As System.Data.OleDb.OleDbDataAdapter
        Dim UserId As Long
        Dim strSQL, dtStr, strDeviceId As String
        Dim ConnStr As String
        Dim flag As Integer
        DtSet = New System.Data.DataSet
        Dim dt As DataTable
        strSQL = ""
        UserId = 0
        flag = 0
        ConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source='" & a_sFilepath & "';Extended Properties=Excel 8.0;"
        MyConnection = New System.Data.OleDb.OleDbConnection(ConnStr)
        'Open Connection Object
        Try
            MyConnection.Open()
        Catch oleEx As OleDb.OleDbException
            MsgBox(oleEx.Message, MsgBoxStyle.Information)
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Exit Sub
        End Try
        'Check The Schema is Proper.
        dt = New DataTable()
        dt = MyConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, Nothing)
        If Not dt Is Nothing OrElse dt.Rows.Count > 0 Then
            Try
                MyCommand = New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM [" & qsrEquipmentName.Text & "$]", MyConnection)
                MyCommand.Fill(DtSet, "" & qsrEquipmentName.Text & "$")
                If DtSet.Tables(0).Rows.Count > 0 Then
                    Dim dtNotImported As DataTable = DtSet.Tables(0).Copy()
                    dtNotImported.Rows.Clear()
                    lblExporting.Text = "1 % Data Imported"
                    Application.DoEvents()
                    For k As Integer = 0 To DtSet.Tables(0).Rows.Count - 1
                        Try
                            lblExporting.Text = ((k * 100) / DtSet.Tables(0).Rows.Count).ToString("N0") & " % Data Imported"
                            If ((k * 100) / DtSet.Tables(0).Rows.Count) > 98 Then
                                PictureLoading.Dock = DockStyle.None
                                PictureLoading.Visible = False
                            End If

                            If DtSet.Tables(0).Rows(k)("EmailLogId").ToString = "" Or DtSet.Tables(0).Rows(k)("EmailDateTime").ToString = "" Then
                                dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                            Else
                                Try
                                    ' Same mapping as the SMS import: PENDING 0, SENT 1, FAILED 2,
                                    ' anything else 0, compared after UCase.
                                    If UCase(DtSet.Tables(0).Rows(k)("EmailStatus")) = "PENDING" Then
                                        flag = 0
                                    ElseIf UCase(DtSet.Tables(0).Rows(k)("EmailStatus")) = "SENT" Then
                                        flag = 1
                                    ElseIf UCase(DtSet.Tables(0).Rows(k)("EmailStatus")) = "FAILED" Then
                                        flag = 2
                                    Else
                                        flag = 0
                                    End If

                                    ' The update rewrites from and to addresses, subject, message,
                                    ' date and status of the matching EmailLog row.
                                    If DtSet.Tables(0).Rows(k)("EmailLogId") <> 0 Then
                                        strSQL = "Update EmailLog Set EmailDateTime='" & TranslateDateTime(DtSet.Tables(0).Rows(k)("EmailDateTime")) & "'" & ", EmailFromAddress='" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("EmailFromAddress")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("EmailFromAddress") & String.Empty)) & "'" & ", EmailToAddress='" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("EmailToAddress")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("EmailToAddress") & String.Empty)) & "'" & ", EmailSubject='" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("EmailSubject")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("EmailSubject") & String.Empty)) & "'" & ", EmailMessage='" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("EmailMessage")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("EmailMessage") & String.Empty)) & "'" & ", EmailStatus=" & flag & " Where EmailLogId = " & CLng(DtSet.Tables(0).Rows(k)("EmailLogId")).ToString
                                    Else
                                        ' The column list puts EmailMessage before EmailSubject,
                                        ' and the values follow that same order.
                                        strSQL = " insert into EmailLog(EquipmentMasterId,EmailDateTime,EmailFromAddress,EmailToAddress,EmailMessage,EmailSubject,EmailStatus) " & _
                                              " values (" & qsrEquipmentName.SelectedItem.ItemData & ",'" & (TranslateDateTime(DtSet.Tables(0).Rows(k)("EmailDateTime"))) & "','" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("EmailFromAddress")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("EmailFromAddress") & String.Empty)) & "','" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("EmailToAddress")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("EmailToAddress") & String.Empty)) & "','" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("EmailMessage")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("EmailMessage") & String.Empty)) & "','" & IIf(IsDBNull(DtSet.Tables(0).Rows(k)("EmailSubject")), String.Empty, ReplaceStr1(DtSet.Tables(0).Rows(k)("EmailSubject") & String.Empty)) & "','" & flag & "')"
                                    End If
                                Catch ex As Exception
                                    dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                                    Continue For
                                End Try
                                If UpdateTableQuery(strSQL) = False Then
                                    dtNotImported.ImportRow(DtSet.Tables(0).Rows(k))
                                    If MsgBox("ERROR IMPORTING DATA FOR RECORD " & Convert.ToDateTime(DtSet.Tables(0).Rows(k)("EmailDateTime")).ToString("yyyy-MMM-dd HH:mm:ss") & " YOU WANT TO CONTINUE", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                        Exit For
                                    End If
                                End If
                            End If
                        Catch myerror As Exception
                            MsgBox("Invalid Excel Sheet", MsgBoxStyle.Information)
                            MyConnection.Close()
                            Exit Sub
                        End Try
                    Next
                    grdGrid.DataSource = dtNotImported
                    grdGrid.Columns(0).Width = 50
                    grdGrid.Columns(0).HeaderText = "Id"
                    grdGrid.Columns(1).Width = 150
                    grdGrid.Columns(2).Width = 400
                    lblExporting.Text = "Data Imported Successfully"
                    Application.DoEvents()
                    MsgBox("Record Saved Successfully", MsgBoxStyle.Information)
                Else
                    MsgBox("No Recoeds Found", MsgBoxStyle.Information)
                End If
            Catch myerror As Exception
                MsgBox("Please Select valid Excel Sheet" & vbCrLf & myerror.Message, MsgBoxStyle.Information)
            End Try
        End If
        DtSet.Dispose()
        MyConnection.Close()
    End Sub
    ''' <summary>
    ''' After a Yes/No confirmation, builds a DELETE for the current log type over the chosen date
    ''' range. It narrows the DELETE by user, equipment or filter text only when those are set, and
    ''' runs it through UpdateTableQuery. Nothing requires a picker choice here, so index 0 deletes
    ''' across all users or equipment in the range.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim Conn As SqlConnection
        Dim i As Integer
        ' Starts as an empty array, so every type except "EM" passes no parameters to
        ' UpdateTableQuery.
        Dim sqlParams() As SqlParameter = {}
        If MsgBox("ARE YOU SURE YOU WANT TO DELETE LOG ? ", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Conn = New SqlConnection()
            lblError.Text = String.Empty
            If strType = "U" Then
                ' The user branch formats dates through TranslateDateTime. The other text-built
                ' branches use a fixed yyyy-MM-dd HH:mm:ss format instead.
                strQuery = "Delete from UserAuditTrail where LogDatetime between '" & TranslateDateTime((qsrReportFromDate.Value)) & "' and '" & TranslateDateTime((qsrReportToDate.Value)) & "'"
                If qsrUserName.SelectedIndex > 0 Then
                    strQuery = strQuery & " and userId=" & qsrUserName.SelectedItem.ItemData.ToString
                End If
                If qsrFilterParameter.Text.Trim <> String.Empty Then
                    ' The filter is a LIKE with % on both sides, so it matches the text anywhere
                    ' in LogEvent. Any % or _ typed into the filter also acts as a wildcard.
                    strQuery = strQuery & " And  LogEvent like '%" & qsrFilterParameter.Text.Replace("'", "''") & "%'"
                End If

            ElseIf strType = "E" Then
                ' Equipment audit rows can be narrowed by user, by equipment, and by a Parameter
                ' text match.
                strQuery = "Delete from EquipmentMasterAuditTrail where AuditTrailDate between '" & (qsrReportFromDate.Value).ToString("yyyy-MM-dd HH:mm:ss") & "' and '" & (qsrReportToDate.Value).ToString("yyyy-MM-dd HH:mm:ss") & "'"
                If qsrUserName.SelectedIndex > 0 Then
                    strQuery = strQuery & " and userId=" & qsrUserName.SelectedItem.ItemData.ToString
                End If
                If qsrEquipmentName.SelectedIndex > 0 Then
                    strQuery = strQuery & " and EquipmentMasterId=" & qsrEquipmentName.SelectedItem.ItemData.ToString
                End If
                If qsrFilterParameter.Text.Trim <> String.Empty Then
                    strQuery = strQuery & " And  Parameter like '%" & qsrFilterParameter.Text.Replace("'", "''") & "%'"
                End If
            ElseIf strType = "A" Then
                strQuery = "Delete from EquipmentMasterAlarmAuditTrail where AlarmLogDateTime between '" & (qsrReportFromDate.Value).ToString("yyyy-MM-dd HH:mm:ss") & "' and '" & (qsrReportToDate.Value).ToString("yyyy-MM-dd HH:mm:ss") & "'"
                If qsrUserName.SelectedIndex > 0 Then
                    ' For alarms, the user picker filters on the acknowledging user, AckUserId.
                    strQuery = strQuery & " and AckUserId=" & qsrUserName.SelectedItem.ItemData.ToString
                End If
                If qsrEquipmentName.SelectedIndex > 0 Then
                    strQuery = strQuery & " and EquipmentMasterId=" & qsrEquipmentName.SelectedItem.ItemData.ToString
                End If
                If qsrFilterParameter.Text.Trim <> String.Empty Then
                    strQuery = strQuery & " And  AlarmEvent like '%" & qsrFilterParameter.Text.Replace("'", "''") & "%'"
                End If
            ElseIf strType = "S" Then
                ' SMS rows are narrowed by equipment and by a match on MobileNo.
                strQuery = "Delete from SMSAuditTrail where SMSDateTime between '" & (qsrReportFromDate.Value).ToString("yyyy-MM-dd HH:mm:ss") & "' and '" & (qsrReportToDate.Value).ToString("yyyy-MM-dd HH:mm:ss") & "'"
                If qsrEquipmentName.SelectedIndex > 0 Then
                    strQuery = strQuery & " and EquipmentMasterId=" & qsrEquipmentName.SelectedItem.ItemData.ToString
                End If
                If qsrFilterParameter.Text.Trim <> String.Empty Then
                    strQuery = strQuery & " And  MobileNo like '%" & qsrFilterParameter.Text.Replace("'", "''") & "%'"
                End If
            ElseIf strType = "EM" Then
                ' The email branch passes dates, equipment and filter as SQL parameters rather
                ' than as text in the query.
                strQuery = "Delete from EmailLog where EmailDateTime between @FromDate and @ToDate"
                If qsrEquipmentName.SelectedIndex > 0 Then
                    strQuery = strQuery & " and EquipmentMasterId=@EquipmentMasterId"
                End If
                If qsrFilterParameter.Text.Trim <> String.Empty Then
                    strQuery = strQuery & " And  EmailToAddress like '%' + @Filter + '%'"
                End If
                ' All four parameters are always supplied, even when the equipment or filter
                ' clause was not added. The @Filter value is the untrimmed box text, and the
                ' pattern is built on the server with '%' + @Filter + '%'.
                sqlParams = {New SqlParameter("@FromDate", qsrReportFromDate.Value), New SqlParameter("@ToDate", qsrReportToDate.Value),
                             New SqlParameter("@EquipmentMasterId", qsrEquipmentName.SelectedItem.ItemData), New SqlParameter("@Filter", qsrFilterParameter.Text)}
            End If
            ' One call serves every branch. Its result only picks which message is shown; the grid
            ' is not refreshed.
            If UpdateTableQuery(strQuery, sqlParams) = False Then
                MsgBox("RECORDS DELETION FAILED", MsgBoxStyle.Information)
            Else
                MsgBox("RECORDS DELETE SUCCESSFULLY", MsgBoxStyle.Information)
            End If
        End If
    End Sub


    Private Sub qsrUserName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles qsrUserName.SelectedIndexChanged

    End Sub
End Class
