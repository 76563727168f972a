' Lets a user pick a device and then export its alarm log for a date range to an Excel workbook,
' import alarm events from a workbook sheet, or delete logged records in the range. Loading fills
' the device list and a default one-month range, and choosing a device copies its group, version
' and parameter number into hidden fields. Export runs a report procedure, clears a fixed temp
' file and hands the table to CreateExcelFile, which writes it through Excel interop and frees the
' COM objects through ReleaseObject. Import reads a sheet named after the device through Jet OLE
' DB and sends each row to a procedure one at a time. Handlers treat combo index 0 as no device
' chosen.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Public NotInheritable Class AlarmLogAnalysis
    Dim SQLCmd As New SqlClient.SqlCommand
    Dim SQLDr As SqlClient.SqlDataReader
    Dim SQLGridDr As SqlClient.SqlDataReader
    Dim SQLGridCmd As New SqlClient.SqlCommand
    Dim clsOpenconnection As New clsConnection
    Dim strQuery As String
    Dim Conn As SqlConnection
    ''' <summary>
    ''' MyDataSet and MyDataTable are only assigned and disposed within btnExcel_Click.
    ''' </summary>
    Dim MyDataSet As DataSet
    Dim MyDataTable As DataTable
    Dim MyDataAdapter As SqlDataAdapter
    Dim Str1 As String
    Dim strDeviceParaName As String

    Private Sub AlarmLogAnalysis_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ToolTip1.ShowAlways = True
        ToolTip1.ReshowDelay = 50
        ToolTip1.AutomaticDelay = 0
        ToolTip1.AutoPopDelay = 5000
        ToolTip1.InitialDelay = 500

        SetFormPosition(Me)
        SetDetailsGridPosition()

        ' Formatting to a date-only string and parsing it back drops the time, so if today is the
        ' 15th the range starts at 00:00:00 on the 16th of last month; the parse relies on the
        ' current culture reading its own month abbreviations.
        qsrReportFromDate.Value = CDate(Now.AddMonths(-1).AddDays(1).ToString("yyyy-MMM-dd 00:00:00"))
        qsrReportToDate.Value = CDate(Now.ToString("yyyy-MMM-dd 23:59:59"))

        PopulateComboBox(qsrEquipmentName, "Exec EquipmentMaster_Populate", "Select Device")
        ' Index 0 is the placeholder, so the form opens with no device chosen and every action
        ' demands a selection first.
        qsrEquipmentName.SelectedIndex = 0

    End Sub
    Private Sub SetDetailsGridPosition()
        ' Fills the form below the filter group, keeping 75 px of height and 100 px of width as
        ' margin; a form 800 px high with a 200 px group gives a grid 525 px high.
        grdGrid.Height = Me.Height - grpMain.Height - 75
        grdGrid.Width = Me.Width - 100
    End Sub
    Private Sub cmbMachineName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles qsrEquipmentName.KeyPress

        If Asc(e.KeyChar) = Keys.Enter Then

        End If
    End Sub

  

    Public Sub New()
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Writes only the AlarmLogDateTime and AlarmEvent columns, matched case-insensitively and in
    ''' the table's own column order, as a header row followed by one row per data row starting at
    ''' row 2.
    ''' </summary>
    Private Sub CreateExcelFile(ByVal dtExport As System.Data.DataTable, ByVal FileName As String)
        lblExporting.Visible = True
        PictureLoading.Visible = True
        PictureLoading.Dock = DockStyle.Fill
        lblExporting.BringToFront()
        Dim iCol As Integer = 0
        Dim iRow As Integer = 1

        Dim TempConnection As New SqlClient.SqlConnection
        TempConnection.ConnectionString = strConnectionString
        Dim mList As clsMyList = qsrEquipmentName.Items(qsrEquipmentName.SelectedIndex)

        Me.Cursor = Cursors.WaitCursor

        ' create a new workbook
        Dim app As Microsoft.Office.Interop.Excel.ApplicationClass = New Microsoft.Office.Interop.Excel.ApplicationClass()
        Dim book As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        Try
            book = app.Workbooks.Add
            sheet = CType(book.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            For Each datCol As DataColumn In dtExport.Columns
                lblExporting.Text = "1 % Data Exported"
                Application.DoEvents()
                If datCol.ColumnName.ToLower = "AlarmLogDateTime".ToLower Or datCol.ColumnName.ToLower = "AlarmEvent".ToLower Then
                    iCol = iCol + 1
                    app.Cells(iRow, iCol) = datCol.ColumnName
                End If

            Next

            For Each datRow As DataRow In dtExport.Rows
                ' iRow still holds the 1-based position of the current data row here, so the last
                ' row reads 100 %; with 200 rows the loading picture hides from row 197 (98.5 %).
                lblExporting.Text = (iRow * 100 / dtExport.Rows.Count).ToString("N0") & " % Data Exported"
                If (iRow * 100 / dtExport.Rows.Count) > 98 Then
                    PictureLoading.Dock = DockStyle.None
                    PictureLoading.Visible = False
                End If
                iRow = iRow + 1
                iCol = 0
                For Each datCol As DataColumn In dtExport.Columns
                    Application.DoEvents()
                    If datCol.ColumnName.ToLower = "AlarmLogDateTime".ToLower Or datCol.ColumnName.ToLower = "AlarmEvent".ToLower Then
                        iCol = iCol + 1
                        If datCol.ColumnName.ToLower = "AlarmLogDateTime".ToLower Then
                            ' The timestamp is written as formatted text, so the cell shows the
                            ' same pattern the import later parses back with Convert.ToDateTime.
                            app.Cells(iRow, iCol) = Convert.ToDateTime(datRow(datCol.ColumnName)).ToString("yyyy-MMM-dd HH:mm:ss")
                        Else
                            app.Cells(iRow, iCol) = datRow(datCol.ColumnName)
                        End If
                        ' AutoFit runs after every written cell, so column widths follow the
                        ' longest value seen so far.
                        sheet.Columns(iCol, Type.Missing).AutoFit()
                    End If

                Next
            Next

            sheet.Activate()
            ' freeze the first row
            sheet.Select(Type.Missing)
            ' Splitting below row 1 and freezing keeps the header visible while scrolling.
            sheet.Application.ActiveWindow.SplitRow = 1
            sheet.Application.ActiveWindow.FreezePanes = True
            sheet.Range("A1", Type.Missing).EntireRow.Font.Bold = True
            sheet.Range("A1", Type.Missing).EntireRow.Locked = True
            ' The sheet takes the device's display text, the same name GetDataFromExcel reads
            ' from; a name Excel rejects raises an error that ends in the Catch.
            sheet.Name = qsrEquipmentName.Text
            ' save the application
            book.SaveAs(FileName, Microsoft.Office.Interop.Excel.XlFileFormat.xlWorkbookNormal, _
                              Type.Missing, Type.Missing, Type.Missing, Type.Missing, _
                              Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange, _
                              Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing)

            book.Close(Type.Missing, Type.Missing, Type.Missing)

            app.Quit()
            lblExporting.Text = "Data Exported Successfully"
            Application.DoEvents()
            ' Opens the saved workbook in whatever program is associated with .xls files.
            System.Diagnostics.Process.Start(FileName)
        Catch ex As Exception
            ' On any failure Quit is skipped, so the Excel process is left to the COM release
            ' below.
            MessageBox.Show("There was an error creating the Excel file", "Error Creating File", MessageBoxButtons.OK)
        Finally
            ' Runs on success and failure alike so the interop references are freed even when the
            ' workbook or sheet was never created.
            ReleaseObject(app)
            ReleaseObject(book)
            ReleaseObject(sheet)
            app = Nothing
            book = Nothing
            sheet = Nothing
            iCol = Nothing
            iRow = Nothing
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Decrements the runtime-callable wrapper's count for a COM object and swallows any error,
    ''' such as a Nothing argument; clearing obj only clears this ByVal copy, and a full garbage
    ''' collection follows every call.
    ''' </summary>
    Private Sub ReleaseObject(ByVal obj As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
        Catch ex As Exception
        Finally
            obj = Nothing
            System.GC.Collect()
        End Try
    End Sub
    ''' <summary>
    ''' Imports alarm events for the selected device from the sheet whose name equals the device
    ''' text; rows that are blank, unparseable or refused by the database are gathered into a table
    ''' and shown in the grid afterwards.
    ''' </summary>
    Public Sub GetDataFromExcel(ByVal a_sFilepath As String)
        lblExporting.Visible = True
        PictureLoading.Visible = True
        PictureLoading.Dock = DockStyle.Fill
        lblExporting.BringToFront()
        Dim Conn As OleDbConnection
        Dim strConnString As String
        Dim dataset As New DataSet()
        Dim datatable As DataTable

        Dim strExec As String = ""
        ' The file path sits in single quotes so spaces in it survive the connection string.
        strConnString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source='" & a_sFilepath & "';Extended Properties=Excel 8.0;"

        ' No selection check is made here, so the device id and sheet name come from whichever
        ' item is currently selected.
        Dim mList As clsMyList = qsrEquipmentName.Items(qsrEquipmentName.SelectedIndex)
        Dim failMessage As String = ""
        Dim Value1 As String = ""
        Dim Value2 As String = ""
        Dim Value3 As String = ""
        Dim Value4 As String = ""
        Dim Value5 As String = ""
        Dim Value6 As String = ""
        Conn = New OleDbConnection(strConnString)
        Try
            Conn.Open()
        Catch ex As OleDbException
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Exit Sub
        End Try

        datatable = New DataTable()
        'get schema table and find table name here 
        datatable = Conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)
        If Not datatable Is Nothing OrElse datatable.Rows.Count > 0 Then

            Try
                ' "[Name$]" addresses the whole worksheet, and Jet takes the first row as column
                ' names, so the sheet must have AlarmLogDateTime and AlarmEvent headers, as
                ' CreateExcelFile writes them.
                Dim dataadapter As New OleDbDataAdapter("SELECT * FROM [" & qsrEquipmentName.Text & "$]", Conn)
                dataadapter.Fill(dataset, "" & qsrEquipmentName.Text & "$")
                If dataset.Tables(0).Rows.Count > 0 Then
                    ' Copying and then clearing yields an empty table with the sheet's columns,
                    ' used to collect rejected rows.
                    Dim dt As DataTable = dataset.Tables(0).Copy()
                    dt.Rows.Clear()

                    lblExporting.Text = "1 % Data Imported"
                    Application.DoEvents()
                    For i As Integer = 0 To dataset.Tables(0).Rows.Count - 1
                        Try
                            ' i starts at 0, so the last row shows (N-1)*100/N; with 200 rows the
                            ' picture hides from i=197, but with 50 rows the top value is exactly
                            ' 98 and the test never passes.
                            lblExporting.Text = (i * 100 / dataset.Tables(0).Rows.Count).ToString("N0") & " % Data Imported"
                            If (i * 100 / dataset.Tables(0).Rows.Count) > 98 Then
                                PictureLoading.Dock = DockStyle.None
                                PictureLoading.Visible = False
                            End If
                            ' Rows with no event text are not sent and go straight to the
                            ' rejection table.
                            If dataset.Tables(0).Rows(i).Item("AlarmEvent").ToString = "" Then
                                dt.ImportRow(dataset.Tables(0).Rows(i))

                            Else
                                Try
                                    ' Device id, timestamp and event text are spliced into the
                                    ' call with single quotes doubled in the event; the trailing
                                    ' 3,3,'',0 arguments are fixed.
                                    strExec = "Exec DeviceMasterAlarmLog_Manage " & mList.ItemData & _
                                    ",'" & Convert.ToDateTime(dataset.Tables(0).Rows(i).Item("AlarmLogDateTime")).ToString("yyyy-MMM-dd HH:mm:ss") & _
                                    "','" & dataset.Tables(0).Rows(i).Item("AlarmEvent").ToString.Replace("'", "''") & _
                                    "',3,3,'',0"
                                Catch ex As Exception
                                    ' An AlarmLogDateTime that will not convert keeps the row as
                                    ' rejected and jumps to DoNext, skipping the database call.
                                    dt.ImportRow(dataset.Tables(0).Rows(i))
                                    GoTo DoNext
                                End Try

                                ' A failed row is kept and the user can stop; answering No leaves
                                ' the loop but still shows the grid and the success message.
                                If UpdateTableQuery(strExec) = False Then
                                    dt.ImportRow(dataset.Tables(0).Rows(i))
                                    If MsgBox("ERROR IMPORTING DATA FOR RECORD " & Convert.ToDateTime(dataset.Tables(0).Rows(i).Item("AlarmLogDateTime")).ToString("yyyy-MMM-dd HH:mm:ss") & " YOU WANT TO CONTINUE", MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.No Then Exit For

                                End If

                            End If
                        Catch ex As Exception
                            ' Any other error, such as a missing column, closes the connection and
                            ' leaves before the grid is filled, with the loading indicators still
                            ' showing.
                            MsgBox("Invalid Excel Sheet", MsgBoxStyle.Information)
                            Conn.Close()
                            Exit Sub
                        End Try
DoNext:
                    Next
                    grdGrid.DataSource = dt
                    ' Widths assume the sheet's first two columns are the timestamp and the event.
                    grdGrid.Columns(0).Width = 150
                    grdGrid.Columns(1).Width = 500
                    lblExporting.Text = "Data Imported Successfully"
                    Application.DoEvents()
                    MsgBox("Record Saved Successfully", MsgBoxStyle.Information)
                Else
                    MsgBox("No Recoeds Found", MsgBoxStyle.Information)
                End If

            Catch ex As Exception
                MsgBox("Please Select valid Excel Sheet", MsgBoxStyle.Information)
            End Try

        End If

        dataset.Dispose()
        Conn.Close()
    End Sub

    Private Sub qsrEquipmentName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles qsrEquipmentName.SelectedIndexChanged

        ' Defaults are set before the lookup so the placeholder, an empty result or a failure all
        ' leave the hidden fields at "", 0 and 0.
        hdnEquipmentTypeGroup.Text = "" : hdnVersion.Text = "0" : hdnParameterNo.Text = "0"
        If qsrEquipmentName.SelectedIndex > 0 Then
            Dim Connection As New SqlConnection
            Dim Command As SqlDataAdapter
            Dim DtSet As DataSet
            Dim DataTable As DataTable
            Dim Str As String

            Try
                Connection.ConnectionString = strConnectionString
                Connection.Open()

                ' Only the first returned row is used.
                Str = "Exec EquipmentMaster_ListData " & CType(qsrEquipmentName.SelectedItem, clsMyList).ItemData.ToString
                Command = New SqlDataAdapter(Str, Connection)
                Command.SelectCommand.CommandType = CommandType.Text
                DtSet = New DataSet
                Command.Fill(DtSet)
                DataTable = DtSet.Tables(0)

                If DataTable.Rows.Count > 0 Then
                    hdnEquipmentTypeGroup.Text = DataTable.Rows(0).Item("EquipmentTypeGroup").ToString
                    hdnVersion.Text = DataTable.Rows(0).Item("Version").ToString
                    hdnParameterNo.Text = DataTable.Rows(0).Item("ParameterNo").ToString

                End If

                Connection.Close()
                Command.Dispose()
                DtSet.Dispose()
                DataTable.Dispose()

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Information)
            Finally
                ' Closing again in Finally covers the failure path; closing an already closed
                ' SqlConnection does nothing.
                Connection.Close()
            End Try
        End If
    End Sub

    Private Sub cmdDeleteLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteLog.Click
        If qsrEquipmentName.SelectedIndex <= 0 Then
            MsgBox("Please Select Device", MsgBoxStyle.Information)
            qsrEquipmentName.Focus()
            Exit Sub
        End If
        If MsgBox("ARE YOU SURE YOU WANT TO DELETE LOG", MsgBoxStyle.YesNo, strApplicationName) = MsgBoxResult.No Then
            Exit Sub
        Else
            ' BETWEEN includes both ends, so records stamped exactly at the From or To time are
            ' deleted too.
            strQuery = "Delete from DeviceMasterAlarmLog " & _
            " Where  AlarmLogDateTime Between '" & TranslateDateTime(qsrReportFromDate.Value) & "' and '" & TranslateDateTime(qsrReportToDate.Value) & "' and DeviceMasterId=" & qsrEquipmentName.SelectedItem.ItemData.ToString
            If UpdateTableQuery(strQuery) Then
                MsgBox("RECORDS DELETED SUCCESSFULLY.", MsgBoxStyle.Information)
            Else
                MsgBox("RECORDS DELETION FAILED.", MsgBoxStyle.Information)
            End If
        End If
    End Sub

    Private Sub btnExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' Excel processes are ended before any validation, so this runs even when no device is
        ' selected.
        KillExcel()
        If qsrEquipmentName.SelectedIndex <= 0 Then
            MsgBox("Please Select Device", MsgBoxStyle.Information)
            qsrEquipmentName.Focus()
            Exit Sub
        End If

        Dim TempConnection As New SqlConnection
        Dim TempConnection2 As New SqlConnection
        Try
            TempConnection.ConnectionString = strConnectionString
            TempConnection.Open()
            MyDataSet = New DataSet
            ' The dates are the pickers' full values, seconds included, as the delete uses them.
            MyDataTable = GetDataset("Exec AlarmAuditTrail_rpt '" & qsrReportFromDate.Value.ToString("yyyy-MMM-dd HH:mm:ss") _
                                     & "','" & qsrReportToDate.Value.ToString("yyyy-MMM-dd HH:mm:ss") _
                                     & "',0,''," & qsrEquipmentName.SelectedItem.ItemData.ToString _
                                     & ",'',-1")
            If MyDataTable.Rows.Count > 0 Then

                ' The export always targets this one fixed path and removes any earlier file
                ' first; if the old file is still open the delete fails and the Catch shows the
                ' message.
                If File.Exists(Application.StartupPath & "\Excel\TempExcel.xls") = True Then File.Delete(Application.StartupPath & "\Excel\TempExcel.xls")


                CreateExcelFile(MyDataTable, Application.StartupPath & "\Excel\TempExcel.xls")
            Else
                MsgBox("No Records Found..".ToUpper, MsgBoxStyle.Information)
            End If
            TempConnection.Close()
            MyDataSet.Dispose()
            MyDataTable.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            TempConnection.Close()
            ' Hides the indicators CreateExcelFile turned on, whether the export ran, found no
            ' rows or failed.
            PictureLoading.Visible = False
            lblExporting.Visible = False
            lblExporting.Text = ""
        End Try
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        MsgBox("UNDER DEVELOPMENT", MsgBoxStyle.Information)

    End Sub
End Class
