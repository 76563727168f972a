''' <summary>
''' A Windows form for one equipment's sensor log. It exports a slice of that equipment's log table,
''' filtered by date and review status, to an Excel workbook. It can import an edited workbook back
''' one row at a time through a stored procedure, and it deletes log rows in a date range. Choosing
''' an equipment fills three hidden text boxes (type group, version, parameter count), which the
''' export query, the column hiding and bolding, and the import loop all read; every action first
''' requires a selection, and index 0 of the equipment combo counts as none. The export strips the
''' "Sensor" prefix from headers and names the sheet after the equipment, which are exactly the
''' sheet and column names the import looks up. Rows the import cannot save are listed in the grid
''' afterwards.
''' </summary>
Public NotInheritable Class DataLogAnalysis
    Dim SQLCmd As New SqlClient.SqlCommand
    Dim SQLDr As SqlClient.SqlDataReader
    Dim SQLGridDr As SqlClient.SqlDataReader
    Dim SQLGridCmd As New SqlClient.SqlCommand
    Dim clsOpenconnection As New clsConnection
    ''' <summary>
    ''' Holds the delete statement built by the delete button; the export and equipment-selection
    ''' handlers declare their own local strQuery, which hides this field inside them.
    ''' </summary>
    Dim strQuery As String
    Dim Conn As System.Data.SqlClient.SqlConnection
    ''' <summary>
    ''' Recreated on each export and disposed after it. MyDataTable below receives the query result
    ''' that CreateExcelFile writes out.
    ''' </summary>
    Dim MyDataSet As DataSet
    Dim MyDataTable As DataTable
    Dim MyDataAdapter As SqlClient.SqlDataAdapter
    Dim Str1 As String
    Dim strDeviceParaName As String
    Private Sub DataLogAnalysis_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ToolTip1.ShowAlways = True
        ToolTip1.ReshowDelay = 50
        ToolTip1.AutomaticDelay = 0
        ToolTip1.AutoPopDelay = 5000
        ToolTip1.InitialDelay = 500
        ' The grid is sized after the form is positioned, because SetDetailsGridPosition reads the
        ' form's current height and width.
        SetFormPosition(Me)
        SetDetailsGridPosition()
        ' The default range starts one month back plus one day at midnight. Run on the 15th, it
        ' starts at 00:00:00 on the 16th of the previous month and ends today at 23:59:59,
        ' covering whole days.
        qsrReportFromDate.Value = Now.AddMonths(-1).AddDays(1).ToString("yyyy-MMM-dd 00:00:00")
        qsrReportToDate.Value = Now.ToString("yyyy-MMM-dd 23:59:59")
        ' The third argument labels the first entry; every handler treats SelectedIndex 0 or below
        ' as no equipment chosen.
        PopulateComboBox(qsrEquipmentName, "Exec EquipmentMaster_Populate", "Select Equipment")

        ' Index 0 ("Datalog") is preselected, so the export query always has a status value to
        ' filter on.
        PopulateReviewApproveType(qsrReviewApproveType)
    End Sub
    Private Sub SetDetailsGridPosition()
        ' The grid fills the space below the main group box. The 75 and 100 pixel margins are
        ' subtracted from the form's outer size, so a 900-high form with a 200-high group gives a
        ' 625-high grid.
        grdGrid.Height = Me.Height - grpMain.Height - 75
        grdGrid.Width = Me.Width - 100
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub



    ''' <summary>
    ''' The ItemData values 0, 1 and 2 are written straight into the export's ReviewedApprovedStatus
    ''' filter. Any exception while filling is swallowed, which leaves the combo possibly empty.
    ''' </summary>
    Public Sub PopulateReviewApproveType(ByVal cmbObj As ComboBox)
        Try
            cmbObj.Items.Clear()
            cmbObj.Items.Add(New clsMyList("Datalog", 0))
            cmbObj.Items.Add(New clsMyList("Reviewed DataLog", 1))
            cmbObj.Items.Add(New clsMyList("Approved Datalog", 2))


            cmbObj.SelectedIndex = 0
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Offers "All" as 0 and then minute-like steps from 1 to 60, each carrying its own number as
    ''' ItemData; errors are swallowed.
    ''' </summary>
    Public Sub PopulateDuration(ByVal cmbObj As ComboBox)
        Try
            cmbObj.Items.Clear()
            cmbObj.Items.Add(New clsMyList("All", 0))
            cmbObj.Items.Add(New clsMyList("1", 1))
            cmbObj.Items.Add(New clsMyList("5", 5))
            cmbObj.Items.Add(New clsMyList("10", 10))
            cmbObj.Items.Add(New clsMyList("15", 15))
            cmbObj.Items.Add(New clsMyList("20", 20))
            cmbObj.Items.Add(New clsMyList("30", 30))
            cmbObj.Items.Add(New clsMyList("60", 60))

            cmbObj.SelectedIndex = 0
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stores single-letter codes d, w and m as the item values behind the Daily, Weekly and
    ''' Monthly labels.
    ''' </summary>
    Public Sub PopulateActionMode(ByVal cmbObj As ComboBox)
        Try
            cmbObj.Items.Clear()
            cmbObj.Items.Add(New clsMyListText("Daily", "d"))
            cmbObj.Items.Add(New clsMyListText("Weekly", "w"))
            cmbObj.Items.Add(New clsMyListText("Monthly", "m"))


            cmbObj.SelectedIndex = 0
        Catch ex As Exception

        End Try
    End Sub
    Private Sub cmbJobMode_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Asc(e.KeyChar) = Keys.Enter Then
        End If
    End Sub
    Sub New()
        InitializeComponent()
    End Sub


    Private Sub cmdClose_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Accepts only digits and control keys such as Backspace; any other key is marked handled so
    ''' the TextBox never shows it. The three handlers below apply the same rule.
    ''' </summary>
    Private Sub txtFromHour_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim txtBox As TextBox = CType(sender, TextBox)
        Dim keychar As Char = e.KeyChar
        If Not (Char.IsDigit(keychar) Or Char.IsControl(keychar)) Then
            e.Handled = True
        End If
    End Sub
    Private Sub txtFromMinutes_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim txtBox As TextBox = CType(sender, TextBox)
        Dim keychar As Char = e.KeyChar
        If Not (Char.IsDigit(keychar) Or Char.IsControl(keychar)) Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtToHour_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim txtBox As TextBox = CType(sender, TextBox)
        Dim keychar As Char = e.KeyChar
        If Not (Char.IsDigit(keychar) Or Char.IsControl(keychar)) Then
            e.Handled = True
        End If
    End Sub
    Private Sub txtToMinutes_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim txtBox As TextBox = CType(sender, TextBox)
        Dim keychar As Char = e.KeyChar
        If Not (Char.IsDigit(keychar) Or Char.IsControl(keychar)) Then
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Export path. It validates the selection, builds a column list sized by the equipment's
    ''' version and parameter count, runs the filtered query, and hands any rows to CreateExcelFile,
    ''' which writes a fixed file name.
    ''' </summary>
    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click

        KillExcel()
        ' Index 0 is the placeholder entry, so this also stops the hidden version and parameter
        ' boxes from being read while they still hold their reset values of "0".
        If qsrEquipmentName.SelectedIndex <= 0 Then
            MsgBox("Please Select Equipment", MsgBoxStyle.Information)
            qsrEquipmentName.Focus()
            Exit Sub
        End If
        Dim Conn1 As New SqlClient.SqlConnection
        Dim Conn2 As New SqlClient.SqlConnection

        qsrChannel.Text = ""
        ' Builds "1,2,...,32". The first pass sets "1" when the text is empty, and passes 2 to 32
        ' append ",i".
        For i As Integer = 1 To 32
            If qsrChannel.Text = "" Then
                qsrChannel.Text = "1"
            Else
                qsrChannel.Text = qsrChannel.Text & "," & i.ToString
            End If
        Next
        Try
            'Open a connection
            Conn1.ConnectionString = strConnectionString
            Conn1.Open()
            MyDataSet = New System.Data.DataSet
            Dim strColumns As String = String.Empty
            Dim strCriteria As String = String.Empty
            ' "PS" group equipment exports two sensor groups beyond its parameter count:
            ' ParameterNo 4 gives 6 groups. CreateExcelFile later hides the limit columns of the
            ' extra groups.
            If hdnEquipmentTypeGroup.Text.Contains("PS") Then
                strCriteria = Val(hdnParameterNo.Text) + 2
            Else
                strCriteria = hdnParameterNo.Text
            End If
            Dim loggerId As Integer
            ' Each sensor group is one run of adjacent columns ending in SensorType.
            ' CreateExcelFile finds a group's other cells by counting back from that SensorType
            ' column, so this order must not change.
            For loggerId = 1 To Val(strCriteria)
                ' Above version 400, each group has 7 columns, adding LowerLower and UpperUpper
                ' around the usual 5. With loggerId 2 on version 500, this appends
                ' ",[SensorLowerLowerValue2],...,[SensorUpperUpperValue2],[SensorType2]".
                If Val(hdnVersion.Text) > 400 Then
                    strColumns = strColumns & ",[SensorLowerLowerValue" & loggerId.ToString & "],[SensorLowerValue" & loggerId.ToString & "],[SensorSetValue" & loggerId.ToString & "],[SensorValue" & loggerId.ToString & "],[SensorUpperValue" & loggerId.ToString & "],[SensorUpperUpperValue" & loggerId.ToString & "],[SensorType" & loggerId.ToString & "]"
                Else
                    strColumns = strColumns & ",[SensorLowerValue" & loggerId.ToString & "],[SensorSetValue" & loggerId.ToString & "],[SensorValue" & loggerId.ToString & "],[SensorUpperValue" & loggerId.ToString & "],[SensorType" & loggerId.ToString & "]"
                End If
            Next

            ' The table name carries the equipment's ItemData as its suffix. The same id also
            ' filters EquipmentMasterId through CSVTOTable, and dates are sent as yyyy-MMM-dd text
            ' between the chosen bounds.
            Dim strQuery As String = "SELECT EML.LogDateTime " & strColumns & " FROM EquipmentMasterLog_" &
                qsrEquipmentName.SelectedItem.ItemData.ToString &
                " AS EML WHERE (EML.LogDateTime BETWEEN '" &
                Convert.ToDateTime(qsrReportFromDate.Text).ToString("yyyy-MMM-dd HH:mm:ss") & "' AND '" & Convert.ToDateTime(qsrReportToDate.Text).ToString("yyyy-MMM-dd HH:mm:ss") &
                "')  AND EML.ReviewedApprovedStatus=" & qsrReviewApproveType.SelectedItem.ItemData.ToString & "  AND  EML.EquipmentMasterId in (select * from CSVTOTable('" &
                qsrEquipmentName.SelectedItem.ItemData.ToString & "'))   ORDER BY EML.LogDateTime "
            MyDataTable = GetDataset(strQuery)

            If MyDataTable.Rows.Count > 0 Then
                ' Any earlier TempExcel.xls in the startup Excel folder is deleted first, so
                ' SaveAs inside CreateExcelFile writes a fresh file at the same path.
                If System.IO.File.Exists(Application.StartupPath & "\Excel\" & "TempExcel" & ".xls") Then
                    System.IO.File.Delete(Application.StartupPath & "\Excel\" & "TempExcel" & ".xls")
                End If
                CreateExcelFile(MyDataTable, Application.StartupPath & "\Excel\" & "TempExcel" & ".xls")

            Else
                MsgBox("No Records Found..".ToUpper, MsgBoxStyle.Information)
            End If
            Conn1.Close()
            MyDataSet.Dispose()
            MyDataTable.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ' Runs even after a failure, hiding the progress picture and label that
            ' CreateExcelFile shows.
            Conn1.Close()
            PictureLoading.Visible = False
            lblExporting.Visible = False
            lblExporting.Text = ""
        End Try

    End Sub

    ''' <summary>
    ''' Writes the table to a new Excel workbook through COM. It puts the header in row 1 and the
    ''' data from row 2, colours each sensor column by its role, and bolds or underlines the value
    ''' cells that sit outside their limits. It then saves to FileName and opens the file with its
    ''' associated program.
    ''' </summary>
    Private Sub CreateExcelFile(ByVal dtExport As DataTable, ByVal FileName As String)

        lblExporting.Visible = True
        PictureLoading.Visible = True
        PictureLoading.Dock = DockStyle.Fill
        lblExporting.BringToFront()
        Dim expconn As New SqlClient.SqlConnection

        expconn.ConnectionString = strConnectionString
        Dim clsMyList As clsMyList = qsrEquipmentName.Items(qsrEquipmentName.SelectedIndex)
        Cursor = Cursors.WaitCursor
        Dim app As New Microsoft.Office.Interop.Excel.ApplicationClass()
        Dim workBook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim workSheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        Dim iCol As Integer = 0
        Dim iRow As Integer = 1
        Try
            workBook = app.Workbooks.Add
            workSheet = workBook.ActiveSheet
            ' Header pass. iCol advances only for exported columns, so sheet column numbers stay
            ' contiguous even when EquipmentMasterId is skipped.
            For Each datCol As DataColumn In dtExport.Columns
                lblExporting.Text = "1 % Data Exported"
                Windows.Forms.Application.DoEvents()
                If datCol.ColumnName.ToLower <> "EquipmentMasterId".ToLower Then
                    iCol = iCol + 1
                    ' "SensorSetValue3" becomes the header "SetValue3". GetDataFromExcel looks up
                    ' columns by these stripped names, such as "SetValue" & J.
                    app.Cells(iRow, iCol) = datCol.ColumnName.Replace("Sensor", "")

                    ' Type columns are hidden in the sheet but still written. The import reads
                    ' them back and then removes them before showing the grid.
                    If datCol.ColumnName.Contains("SensorType") Then
                        workSheet.Columns(iCol).EntireColumn.Hidden = True
                    Else
                        workSheet.Columns(iCol).AutoFit()
                    End If
                    If hdnEquipmentTypeGroup.Text.Contains("PS") Then
                        If (datCol.ColumnName.Contains("SensorLowerValue") Or datCol.ColumnName.Contains("SensorUpperValue") Or datCol.ColumnName.Contains("SensorLowerLowerValue") Or datCol.ColumnName.Contains("SensorUpperUpperValue")) Then
                            ' Each test strips one prefix and reads the trailing number; with
                            ' other prefixes Val sees leading letters and yields 0. With
                            ' ParameterNo 4, "SensorLowerValue5" gives 5 > 4 and its column is
                            ' hidden, while SetValue5 and Value5 stay visible.
                            If Val(datCol.ColumnName.Replace("SensorLowerValue", "")) > Val(hdnParameterNo.Text) Then
                                workSheet.Columns(iCol).EntireColumn.Hidden = True
                            End If
                            If Val(datCol.ColumnName.Replace("SensorUpperValue", "")) > Val(hdnParameterNo.Text) Then
                                workSheet.Columns(iCol).EntireColumn.Hidden = True
                            End If
                            If Val(datCol.ColumnName.Replace("SensorLowerLowerValue", "")) > Val(hdnParameterNo.Text) Then
                                workSheet.Columns(iCol).EntireColumn.Hidden = True
                            End If
                            If Val(datCol.ColumnName.Replace("SensorUpperUpperValue", "")) > Val(hdnParameterNo.Text) Then
                                workSheet.Columns(iCol).EntireColumn.Hidden = True
                            End If

                        End If

                    End If
                End If
            Next
            ' Data pass. iRow starts at 1 here, so the first data row is written to sheet row 2.
            For Each datRow As DataRow In dtExport.Rows
                ' Percent is computed before iRow is incremented. With 50 rows, the first row
                ' shows 2 % and the fiftieth shows 100 %.
                lblExporting.Text = ((iRow * 100) / dtExport.Rows.Count).ToString("N0") & " % Data Exported"

                ' Above 98 % the full-form loading picture is undocked and hidden; for 50 rows
                ' this happens only on the last row (100 %), since row 49 gives exactly 98.
                If ((iRow * 100) / dtExport.Rows.Count) > 98 Then

                    PictureLoading.Dock = DockStyle.None
                    PictureLoading.Visible = False
                End If
                iRow = iRow + 1
                iCol = 0

                ' Columns are handled in query order. The limit checks below depend on this,
                ' because they reach earlier cells of the same row by fixed offsets from the
                ' SensorType column.
                For Each datCol As DataColumn In dtExport.Columns
                    Windows.Forms.Application.DoEvents()
                    If datCol.ColumnName.ToLower <> "EquipmentMasterId".ToLower Then
                        iCol = iCol + 1
                        ' The timestamp is written as formatted text rather than a date value, so
                        ' it looks the same as the format used in the export query.
                        If datCol.ColumnName.ToLower = "LogDateTime".ToLower Then
                            app.Cells(iRow, iCol) = Convert.ToDateTime(datRow(datCol.ColumnName)).ToString("yyyy-MMM-dd HH:mm:ss")
                            workSheet.Columns(iCol).AutoFit()
                        Else
                            app.Cells(iRow, iCol) = datRow(datCol.ColumnName)
                            If datCol.ColumnName.ToLower <> "EquipmentMasterId".ToLower And datCol.ColumnName.ToLower <> "EquipmentMasterLogId".ToLower Then
                                ' Sensor cells show one decimal place, negative ones with their sign.
                                workSheet.Cells(iRow, iCol).NumberFormat = "##0.0"
                            End If
                        End If
                        ' The name checks run in this order, and none of the names contains
                        ' another's pattern; "SensorLowerLowerValue2", for example, does not
                        ' contain "SensorLowerValue". Each column therefore gets exactly one
                        ' colour.
                        If datCol.ColumnName.Contains("SensorLowerLowerValue") Then
                            app.Cells(iRow, iCol).Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightYellow)

                        Else
                            If datCol.ColumnName.Contains("SensorLowerValue") Then
                                app.Cells(iRow, iCol).Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightGreen)
                            Else

                                If datCol.ColumnName.Contains("SensorSetValue") Then
                                    app.Cells(iRow, iCol).Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightCyan)

                                Else
                                    If datCol.ColumnName.Contains("SensorValue") Then
                                        app.Cells(iRow, iCol).Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightSkyBlue)

                                    Else
                                        If datCol.ColumnName.Contains("SensorUpperValue") Then
                                            app.Cells(iRow, iCol).Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightPink)
                                        Else
                                            If datCol.ColumnName.Contains("SensorUpperUpperValue") Then
                                                app.Cells(iRow, iCol).Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightGray)

                                            Else


                                                ' The SensorType column closes its group, so by this
                                                ' point the group's limit and value cells of this
                                                ' row have already been written to the sheet.
                                                If datCol.ColumnName.Contains("SensorType") Then
                                                    app.Cells(iRow, iCol).Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightBlue)
                                                    ' For "PS" equipment, the extra groups beyond
                                                    ' ParameterNo skip the limit checks. Continue For
                                                    ' moves on to the next column, after the colour has
                                                    ' been applied.
                                                    If hdnEquipmentTypeGroup.Text.Contains("PS") Then
                                                        If Val(datCol.ColumnName.Replace("SensorType", "")) > Val(hdnParameterNo.Text) Then
                                                            Continue For
                                                        End If
                                                    End If
                                                    ' Above version 400 the layout back from Type is
                                                    ' LowerLower -6, Lower -5, Set -4, Value -3, Upper
                                                    ' -2, UpperUpper -1; otherwise it is Lower -4, Set
                                                    ' -3, Value -2, Upper -1.
                                                    If Val(hdnVersion.Text) > 400 Then
                                                        ' The value is bolded when it falls outside the
                                                        ' Lower..Upper band, but only if both limits are
                                                        ' non-zero. Lower 2.0, Upper 8.0 and Value 9.5 gives
                                                        ' Upper < Value, so it is bold; a zero limit skips
                                                        ' the check entirely.
                                                        If Val(workSheet.Cells(iRow, iCol - 5).value) <> 0 And Val(workSheet.Cells(iRow, iCol - 2).value) <> 0 Then
                                                            If Val(workSheet.Cells(iRow, iCol - 5).value) > Val(workSheet.Cells(iRow, iCol - 3).value) Or Val(workSheet.Cells(iRow, iCol - 2).value) < Val(workSheet.Cells(iRow, iCol - 3).value) Then
                                                                workSheet.Cells(iRow, iCol - 3).Font.Bold = True
                                                            End If
                                                        End If
                                                    Else
                                                        If Val(workSheet.Cells(iRow, iCol - 4).value) <> 0 And Val(workSheet.Cells(iRow, iCol - 1).value) <> 0 Then
                                                            If Val(workSheet.Cells(iRow, iCol - 4).value) > Val(workSheet.Cells(iRow, iCol - 2).value) Or Val(workSheet.Cells(iRow, iCol - 1).value) < Val(workSheet.Cells(iRow, iCol - 2).value) Then
                                                                workSheet.Cells(iRow, iCol - 2).Font.Bold = True
                                                            End If
                                                        End If
                                                    End If
                                                    ' The second band applies only above version 400: a
                                                    ' value outside LowerLower..UpperUpper, with both
                                                    ' non-zero, is underlined. A value can be both bold
                                                    ' and underlined.
                                                    If Val(hdnVersion.Text) > 400 Then
                                                        If Val(workSheet.Cells(iRow, iCol - 6).value) <> 0 And Convert.ToDouble(workSheet.Cells(iRow, iCol - 1).value) <> 0 Then
                                                            If Val(workSheet.Cells(iRow, iCol - 6).value) > Val(workSheet.Cells(iRow, iCol - 3).value) Or Val(workSheet.Cells(iRow, iCol - 1).value) < Val(workSheet.Cells(iRow, iCol - 3).value) Then
                                                                workSheet.Cells(iRow, iCol - 3).Font.Underline = True
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Next
            ' Freezes the header row, and names the sheet after the equipment's display text. That
            ' name is the one GetDataFromExcel later reads as "[name$]".
            workSheet.Activate()
            workSheet.Select()
            app.ActiveWindow.SplitRow = 1
            app.ActiveWindow.FreezePanes = True
            workSheet.Range("A1").EntireRow.Font.Bold = True
            workSheet.Range("A1").EntireRow.Locked = True
            workSheet.Name = qsrEquipmentName.Text
            workBook.SaveAs(FileName, CType(-4143, Microsoft.Office.Interop.Excel.XlFileFormat), Type.Missing, Type.Missing, Type.Missing, Type.Missing, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing)
            workBook.Close(Type.Missing, Type.Missing, Type.Missing)
            app.Quit()
            lblExporting.Text = "Data Exported Successfully"
            Windows.Forms.Application.DoEvents()

            ' Opens the saved file with whatever program the system associates with .xls.
            Process.Start(FileName)

        Catch ex As Exception
            MessageBox.Show("There was an error creating the Excel file", "Error Creating File", MessageBoxButtons.OK)
        Finally
            ' Each COM reference is released even when writing failed. The local variables are
            ' then cleared so no reference to the Excel objects is kept.
            ReleaseObject(app)
            ReleaseObject(workBook)
            ReleaseObject(workSheet)
            app = Nothing
            workBook = Nothing
            workSheet = Nothing
            iCol = 0
            iRow = 0
            Me.Cursor = Cursors.Default

        End Try
    End Sub
    ''' <summary>
    ''' Releases the COM reference and ignores any release error. GC.Collect then runs so that
    ''' leftover wrappers are finalized promptly.
    ''' </summary>
    Private Sub ReleaseObject(ByVal obj As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
        Catch ex As Exception
        Finally
            obj = Nothing
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Import entry point. After GetDataFromExcel returns, normally or early, this hides the
    ''' progress picture and label that it showed.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Try
            If qsrEquipmentName.SelectedIndex <= 0 Then
                MsgBox("Please Select Equipment", MsgBoxStyle.Information)
                qsrEquipmentName.Focus()
                Exit Sub
            End If

            OpenFileDialog1.InitialDirectory = Application.StartupPath & "\" & "Excel"
            ' The name is cleared before the dialog opens, so an empty name afterwards means
            ' nothing was picked.
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            If OpenFileDialog1.FileName <> "" Then

                GetDataFromExcel(OpenFileDialog1.FileName)
            Else
                MsgBox("Please Select Excel File ..")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
        PictureLoading.Visible = False
        lblExporting.Visible = False
        lblExporting.Text = ""
    End Sub

    ''' <summary>
    ''' Reads the sheet named after the selected equipment from the chosen workbook. Each row passes
    ''' to EquipmentMasterLog_Manage as one call, with 20 slots per value kind. Rows that are
    ''' incomplete or that the call rejects are copied to dtCloned, which ends up as the grid's
    ''' data.
    ''' </summary>
    Public Sub GetDataFromExcel(ByVal a_sFilepath As String)

        lblExporting.Visible = True
        PictureLoading.Visible = True
        PictureLoading.Dock = DockStyle.Fill
        lblExporting.BringToFront()
        Dim ds As New DataSet()
        Dim strSql As String = ""
        Dim clsMyList As clsMyList = qsrEquipmentName.Items(qsrEquipmentName.SelectedIndex)
        ' The file path is quoted inside the Jet OLE DB connection string, and Excel 8.0 selects
        ' the workbook format read by the provider.
        Dim connStr As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source='" + a_sFilepath + "';Extended Properties=Excel 8.0;"
        Dim strInsertActionRate As String = ""
        Dim strInsertVolume As String = ""
        Dim strInsertActualRate As String = ""
        Dim strInsertLowerLowerRange As String = ""
        Dim strInsertUpperUpperRange As String = ""
        Dim strInsertSetRate As String = ""
        Dim strInsertType As String = ""

        Dim objxlsconnection As New System.Data.OleDb.OleDbConnection(connStr)
        Try
            objxlsconnection.Open()
        Catch oleDbEx As System.Data.OleDb.OleDbException
            MsgBox(oleDbEx.Message, MsgBoxStyle.Information)
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Exit Sub
        End Try
        Dim dtExcelSchemaTable As New DataTable()
        dtExcelSchemaTable = objxlsconnection.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, Nothing)
        If Not dtExcelSchemaTable Is Nothing OrElse dtExcelSchemaTable.Rows.Count > 0 Then
            Try
                ' Sheets are addressed as "[Name$]". This only matches workbooks whose sheet
                ' carries the equipment's exact display text, as CreateExcelFile names it.
                Dim objCommand As New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM [" & qsrEquipmentName.Text & "$]", objxlsconnection)
                objCommand.Fill(ds, "" & qsrEquipmentName.Text & "$")
                If ds.Tables(0).Rows.Count > 0 Then
                    ' Copying and then clearing keeps the sheet's column schema, so rejected rows
                    ' can be imported into it unchanged.
                    Dim dtCloned As DataTable = ds.Tables(0).Copy()
                    dtCloned.Rows.Clear()
                    lblExporting.Text = "1 % Data Imported"
                    Windows.Forms.Application.DoEvents()

                    ' Unlike the export, i starts at 0 here, so the first row shows 0 %.
                    For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                        Try
                            lblExporting.Text = ((i * 100) / ds.Tables(0).Rows.Count).ToString("N0") & " % Data Imported"
                            If ((i * 100) / ds.Tables(0).Rows.Count) > 98 Then
                                PictureLoading.Dock = DockStyle.None
                                PictureLoading.Visible = False
                            End If
                            strInsertActionRate = String.Empty
                            strInsertVolume = String.Empty
                            strInsertActualRate = String.Empty
                            strInsertLowerLowerRange = String.Empty
                            strInsertUpperUpperRange = String.Empty
                            strInsertSetRate = String.Empty
                            strInsertType = String.Empty

                            ' Always fills 20 slots per list, whatever ParameterNo is, so the
                            ' procedure gets a fixed argument count. Each list contributes 20
                            ' entries, each ending in a comma; seven lists give 140 values after
                            ' the id and timestamp.
                            For J = 1 To 20
                                If Val(hdnParameterNo.Text) >= J Then
                                    ' Inside the parameter count, a row with any empty Lower, Set,
                                    ' Value or Upper cell is set aside whole and never sent; GoTo
                                    ' NextRow skips the rest of its slots.
                                    If (ds.Tables(0).Rows(i)("LowerValue" & J.ToString).ToString = "" Or ds.Tables(0).Rows(i)("SetValue" & J.ToString).ToString = "") Or (ds.Tables(0).Rows(i)("Value" & J.ToString).ToString = "" Or ds.Tables(0).Rows(i)("UpperValue" & J.ToString).ToString = "") Then
                                        dtCloned.ImportRow(ds.Tables(0).Rows(i))
                                        GoTo NextRow
                                    Else
                                        ' Each cell is reformatted to one decimal without digit
                                        ' grouping and quoted, so 12.34 is sent as '12.3'. The
                                        ' list names do not match the sheet columns one to one:
                                        ' Lower fills strInsertVolume, Set fills
                                        ' strInsertActualRate, Value fills strInsertSetRate and
                                        ' Upper fills strInsertActionRate.
                                        strInsertVolume = strInsertVolume & "'" & IIf(ds.Tables(0).Rows(i)("LowerValue" & J.ToString).ToString = "", "0.0", FormatNumber(ds.Tables(0).Rows(i)("LowerValue" & J.ToString), 1, TriState.False, TriState.False, TriState.False).ToString) & "',"
                                        strInsertActualRate = strInsertActualRate & "'" & IIf(ds.Tables(0).Rows(i)("SetValue" & J.ToString).ToString = "", "0.0", FormatNumber(ds.Tables(0).Rows(i)("SetValue" & J.ToString), 1, TriState.False, TriState.False, TriState.False).ToString) & "',"
                                        strInsertSetRate = strInsertSetRate & "'" & IIf(ds.Tables(0).Rows(i)("Value" & J.ToString).ToString = "", "0.0", FormatNumber(ds.Tables(0).Rows(i)("Value" & J.ToString), 1, TriState.False, TriState.False, TriState.False).ToString) & "',"
                                        strInsertActionRate = strInsertActionRate & "'" & IIf(ds.Tables(0).Rows(i)("UpperValue" & J.ToString).ToString = "", "0.0", FormatNumber(ds.Tables(0).Rows(i)("UpperValue" & J.ToString), 1, TriState.False, TriState.False, TriState.False).ToString) & "',"
                                        ' Type values are taken from the sheet's first data row
                                        ' for every record, passed through SqlTypeValue, and an
                                        ' empty Type becomes an unquoted 0.0.
                                        strInsertType = strInsertType & IIf(ds.Tables(0).Rows(0)("Type" & J.ToString).ToString = "", "0.0", SqlTypeValue(ds.Tables(0).Rows(0)("Type" & J.ToString).ToString)) & ","
                                        ' Above version 400, an empty LowerLower or UpperUpper
                                        ' cell also sets the row aside; at or below 400, both
                                        ' slots get '0.0'.
                                        If Val(hdnVersion.Text) > 400 Then
                                            If ds.Tables(0).Rows(i)("LowerLowerValue" & J.ToString).ToString = "" Or ds.Tables(0).Rows(i)("UpperUpperValue" & J.ToString).ToString = "" Then
                                                dtCloned.ImportRow(ds.Tables(0).Rows(i))
                                                GoTo NextRow
                                            Else
                                                strInsertLowerLowerRange = strInsertLowerLowerRange & IIf(ds.Tables(0).Rows(i)("LowerLowerValue" & J.ToString).ToString = "", "0.0", FormatNumber(ds.Tables(0).Rows(i)("LowerLowerValue" & J.ToString), 1, TriState.False, TriState.False, TriState.False).ToString) & ","
                                                strInsertUpperUpperRange = strInsertUpperUpperRange & IIf(ds.Tables(0).Rows(i)("UpperUpperValue" & J.ToString).ToString = "", "0.0", FormatNumber(ds.Tables(0).Rows(i)("UpperUpperValue" & J.ToString), 1, TriState.False, TriState.False, TriState.False).ToString) & ","
                                            End If
                                        Else
                                            strInsertLowerLowerRange &= "'0.0'" & ","
                                            strInsertUpperUpperRange &= "'0.0'" & ","

                                        End If
                                    End If
                                Else

                                    ' Slots beyond the parameter count are padded with '0.0', and
                                    ' their Type repeats Type1 of the first row.
                                    strInsertLowerLowerRange &= "'0.0'" & ","
                                    strInsertVolume &= "'0.0'" & ","
                                    strInsertSetRate &= "'0.0'" & ","
                                    strInsertActionRate &= "'0.0'" & ","
                                    strInsertUpperUpperRange &= "'0.0'" & ","
                                    strInsertActualRate &= "'0.0'" & ","
                                    strInsertType = strInsertType & IIf(ds.Tables(0).Rows(0)("Type1").ToString = "", "0.0", SqlTypeValue(ds.Tables(0).Rows(0)("Type1").ToString)) & ","
                                End If
                            Next
                            Try
                                ' The argument order is id, timestamp, then Value, Lower, Upper,
                                ' LowerLower, UpperUpper, Type and Set lists, then '' and 0. A bad
                                ' LogDateTime throws here, and the row is set aside without being
                                ' sent.
                                strSql = "Exec EquipmentMasterLog_Manage " & qsrEquipmentName.SelectedItem.ItemData.ToString & ",'" &
                                    Convert.ToDateTime(ds.Tables(0).Rows(i)("LogDateTime")).ToString("yyyy-MMM-dd HH:mm:ss") & "'," &
                                   strInsertSetRate & strInsertVolume & strInsertActionRate &
                                   strInsertLowerLowerRange & strInsertUpperUpperRange & strInsertType &
                                   strInsertActualRate & "'',0"
                            Catch ex As Exception
                                dtCloned.ImportRow(ds.Tables(0).Rows(i))
                                Continue For

                            End Try
                            ' A failed save keeps the row for the grid. Answering No stops the
                            ' loop, and the rows after it are neither saved nor listed.
                            If (UpdateTableQuery(strSql)) = False Then
                                dtCloned.ImportRow(ds.Tables(0).Rows(i))
                                If (MsgBox("ERROR IMPORTING DATA FOR RECORD " & Convert.ToDateTime(ds.Tables(0).Rows(i)("LogDateTime")).ToString("yyyy-MMM-dd HH:mm:ss") & " YOU WANT TO CONTINUE", MsgBoxStyle.YesNo) = MsgBoxResult.No) Then
                                    Exit For
                                End If

                            End If
                        Catch ex As Exception
                            ' Any other error in a row, such as a missing column name, ends the
                            ' whole import at once, without filling the grid.
                            MsgBox("Invalid Excel Sheet", MsgBoxStyle.Information)
                            objxlsconnection.Close()
                            Exit Sub
                        End Try
NextRow:
                    Next
NextColumn:
                    ' Removing a column shifts the later indexes, so each removal restarts the
                    ' scan from column 0 until no name containing "Type" is left.
                    For K As Integer = 0 To dtCloned.Columns.Count - 1
                        If dtCloned.Columns(K).ToString.Contains("Type") Then
                            dtCloned.Columns.RemoveAt(K)
                            GoTo NextColumn
                        End If
                    Next

                    ' The grid shows only the rows set aside; an empty grid means every row was
                    ' sent successfully.
                    grdGrid.DataSource = dtCloned
                    grdGrid.Columns(0).Width = 150
                    lblExporting.Text = "Data Imported Successfully"
                    Windows.Forms.Application.DoEvents()
                    MsgBox("Record Saved Successfully", MsgBoxStyle.Information)
                Else
                    MsgBox("No Recoeds Found", MsgBoxStyle.Information)
                End If

            Catch ex As Exception
                MsgBox("Please Select valid Excel Sheet", MsgBoxStyle.Information)

            End Try
        End If
        ds.Dispose()
        objxlsconnection.Close()
    End Sub

    ''' <summary>
    ''' Formats a Type cell as a SQL literal. Finite numbers parsed with the invariant culture go in
    ''' bare in round-trip form, so "3" gives 3. Anything else, including "NaN", is single-quoted
    ''' with inner quotes doubled, so a'b gives 'a''b'.
    ''' </summary>
    Private Function SqlTypeValue(ByVal value As String) As String
        Dim number As Double
        If Double.TryParse(value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) AndAlso Not Double.IsNaN(number) AndAlso Not Double.IsInfinity(number) Then
            Return number.ToString("R", Globalization.CultureInfo.InvariantCulture)
        End If
        Return "'" & value.Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Deletes this equipment's rows inside the chosen range from its own suffixed log table, after
    ''' the user confirms.
    ''' </summary>
    Private Sub cmdDeleteLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteLog.Click
        If qsrEquipmentName.SelectedIndex <= 0 Then
            MsgBox("Please Select Equipment", MsgBoxStyle.Information)
            qsrEquipmentName.Focus()
            Exit Sub
        End If
        If (MsgBox("ARE YOU SURE YOU WANT TO DELETE LOG", MsgBoxStyle.YesNo, strApplicationName) = MsgBoxResult.No) Then
            Exit Sub

        End If
        Dim clsMyList As clsMyList = qsrEquipmentName.Items(qsrEquipmentName.SelectedIndex)
        ' The bounds come from the pickers' Value through TranslateDateTime, and
        ' ReviewedApprovedStatus is not filtered, so rows of every status in the range go.
        strQuery = "Delete from EquipmentMasterLog_" & qsrEquipmentName.SelectedItem.ItemData.ToString & " Where  LogDateTime Between '" &
        TranslateDateTime(qsrReportFromDate.Value) & "' and '" & TranslateDateTime(qsrReportToDate.Value) & "' and EquipmentMasterId=" & qsrEquipmentName.SelectedItem.ItemData.ToString
        ' UpdateTableQuery's True or False result alone decides which message the user sees.
        If (UpdateTableQuery(strQuery)) = True Then
            MsgBox("RECORDS DELETED SUCCESSFULLY.", MsgBoxStyle.Information)
        Else
            MsgBox("RECORDS DELETION FAILED.", MsgBoxStyle.Information)
        End If
    End Sub
    ''' <summary>
    ''' Loads the settings that steer export and import for the chosen equipment into the hidden
    ''' boxes.
    ''' </summary>
    Private Sub qsrEquipmentName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles qsrEquipmentName.SelectedIndexChanged
        ' Resets first, so the placeholder entry, an empty result or a failed query all leave an
        ' empty group and "0" for version and parameter count.
        hdnEquipmentTypeGroup.Text = ""
        hdnVersion.Text = "0"
        hdnParameterNo.Text = "0"

        If qsrEquipmentName.SelectedIndex > 0 Then

            Dim Conn As New System.Data.SqlClient.SqlConnection
            Dim clsMyList As clsMyList = qsrEquipmentName.Items(qsrEquipmentName.SelectedIndex)
            'Open a connection
            Try
                Conn.ConnectionString = strConnectionString
                Conn.Open()

                ' Only the first returned row is read; EquipmentTypeGroup, Version and ParameterNo
                ' must be columns of that result.
                Dim strQuery As String = "Exec EquipmentMaster_ListData " & clsMyList.ItemData.ToString
                Dim cmd As New System.Data.SqlClient.SqlDataAdapter(strQuery, Conn)
                cmd.SelectCommand.CommandType = CommandType.Text
                Dim ds As DataSet = New System.Data.DataSet()
                cmd.Fill(ds)
                Dim dt As DataTable = ds.Tables(0)
                If dt.Rows.Count > 0 Then

                    hdnEquipmentTypeGroup.Text = dt.Rows(0).Item("EquipmentTypeGroup").ToString()
                    hdnVersion.Text = dt.Rows(0).Item("Version").ToString()
                    hdnParameterNo.Text = dt.Rows(0).Item("ParameterNo").ToString()
                End If

                Conn.Close()
                cmd.Dispose()
                ds.Dispose()
                dt.Dispose()

            Catch Ex As Exception
                MsgBox(Ex.Message, MsgBoxStyle.Information)
            Finally
                Conn.Close()
            End Try
        End If

    End Sub


End Class
