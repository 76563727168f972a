' Removes a department's data from the archive database. On load the department list is filled,
' and picking a department reloads the equipment list from EquipmentMaster for that BranchId. The
' buttons then delete either the one chosen equipment, or every listed equipment followed by the
' department's users. Removing an equipment drops the log tables whose names end in its
' EquipmentMasterId, then deletes its rows from the audit, SMS, parameter and master tables. The
' methods share the form-level Conn, myCommand and strQuery fields, and the deleting and loading
' methods each assign a fresh connection to strArchiveConnectionString. Completed reverts are
' appended to DataLog.txt in the startup folder.
Imports System.IO
Imports System.ComponentModel
Imports System.Data.SqlClient


Public Class RevertDatabase
    ''' <summary>
    ''' Department item chosen in CmbDepartment_SelectedIndexChanged; its ItemData is the BranchId
    ''' that filters EquipmentMaster, and DeleteDatabase reads it again to reload the list.
    ''' </summary>
    Private mList As clsMyList

    Private clsOpenconnection As New clsConnection
    Dim myReader As SqlClient.SqlDataReader
    Dim myCommand As SqlClient.SqlCommand

    ''' <summary>
    ''' Shared connection that each database method replaces with a new one and closes in its
    ''' Finally, so calls must run one after another and never overlap.
    ''' </summary>
    Dim Conn As SqlClient.SqlConnection
    Dim MyDataTable As DataTable
    Dim strQuery As String

    Dim strComboSelectText As String

    Private clsCryptography As New clsCryptography


    ''' <summary>
    ''' adapter and ds are reused by every PopulateEquipmentComboBox call; ds is cleared after each
    ''' fill, so Tables(0) holds only the latest query's rows.
    ''' </summary>
    Dim adapter As New SqlClient.SqlDataAdapter()
    Dim ds As New DataSet()
    Dim FILE_NAME As String = Application.StartupPath + "\Error.txt"
    ''' <summary>
    ''' DeleteDatabase appends to this file only when it already exists; nothing in this class
    ''' creates it.
    ''' </summary>
    Dim LOG_FILE_NAME As String = Application.StartupPath & "\Log.txt"

    Private Sub RevertDatabase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The button handlers treat department index 0 as no department chosen.
        Call PopulateComboBox(CmbDepartment, "Exec BranchMaster_Populate", "Select Department")

    End Sub

    Private Sub CmbDepartment_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbDepartment.SelectedIndexChanged
        Dim strSQL As String = ""

        ' The item is cast to clsMyList so its ItemData can be read as the BranchId.
        mList = DirectCast(CmbDepartment.Items(CmbDepartment.SelectedIndex), clsMyList)
        ' Ordering by EquipmentName fixes the list order that the index-based loops walk through.
        strSQL = "Select * from EquipmentMaster where BranchId = " & Convert.ToString(mList.ItemData) & " Order by EquipmentName"
        PopulateEquipmentComboBox(strSQL, "Select Equipment")
    End Sub

    ''' <summary>
    ''' Works through the equipment at indexes 1 to Count-1, skipping the placeholder. When the
    ''' placeholder is selected it processes every equipment, otherwise only the selected one. Each
    ''' equipment gets one batch of drop and delete statements and a progress report.
    ''' </summary>
    Private Sub DeleteDatabase()
        Try
            Dim Percent As Double

            Conn = New SqlClient.SqlConnection(strArchiveConnectionString)
            Conn.Open()

            For ii As Integer = 1 To cmbEquipment.Items.Count - 1
                If cmbEquipment.SelectedIndex = 0 Or ii = cmbEquipment.SelectedIndex Then
                    ' ItemArray(1) is the ValueMember column, which holds EquipmentMasterId,
                    ' because PopulateEquipmentComboBox adds DisplayMember first and ValueMember
                    ' second.
                    Dim EID As Long = CType(cmbEquipment.Items.Item(ii), DataRowView).Row.ItemArray(1)
                    Call setLabelTxt("Equipment |" + CType(cmbEquipment.Items.Item(ii), DataRowView).Row.ItemArray(0))
                    If (File.Exists(LOG_FILE_NAME)) Then
                        Dim objWriter As System.IO.StreamWriter = File.AppendText(LOG_FILE_NAME)
                        objWriter.WriteLine(vbCrLf & "Equipment |" + CType(cmbEquipment.Items.Item(ii), DataRowView).Row.ItemArray(0))
                        objWriter.Flush()
                        objWriter.Close()
                    End If

                    ' One batch per equipment with no existence checks. If any statement fails,
                    ' ExecuteNonQuery raises, the Catch ends the whole run, and later equipment is
                    ' left untouched.
                    strQuery = "Drop Table EquipmentMasterLog_" & EID.ToString() & " Drop table EquipmentMasterHourlyLog_" & EID.ToString() & "  Drop table EquipmentMasterMovingLog_" & EID.ToString() _
                        & "  Delete from EquipmentMasterAuditTrail Where EquipmentMasterId = " & EID.ToString() & "  Delete from EquipmentMasterAlarmAuditTrail Where EquipmentMasterId = " & EID.ToString() _
                        & "  Delete from EquipmentMaster Where EquipmentMasterId = " & EID.ToString()

                    myCommand = New SqlClient.SqlCommand(strQuery, Conn)
                    myCommand.ExecuteNonQuery()

                    If cmbEquipment.SelectedIndex = 0 Then
                        ' Example: with the placeholder plus three equipment Count is 4, so ii =
                        ' 1, 2, 3 report 25, 50 and 75; the final report then fills the bar to
                        ' 100.
                        Percent = (100 * ii) / cmbEquipment.Items.Count
                    Else
                        Percent = 100
                    End If

                    bgWorker.ReportProgress(Math.Round(Percent))

                End If
            Next

            bgWorker.ReportProgress(100)

            myCommand.Dispose()
            Conn.Close()

            ' Reloads the current department's list without the EquipmentName ordering, so deleted
            ' items disappear from the combo.
            Call PopulateEquipmentComboBox("Select * from EquipmentMaster where BranchId = " & Convert.ToString(mList.ItemData), "Select Equipment")

            MsgBox("Data Revert Successfully.", vbInformation)
        Catch ex As Exception
            MsgBox("Operation failed.", vbInformation)
        Finally
            ' Close on an already closed SqlConnection does nothing, so repeating it after the
            ' close in the Try is harmless.
            Conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the equipment list with a placeholder at index 0 whose value is 0. The query must
    ''' return EquipmentName and EquipmentMasterId. Other handlers treat index 0, or value "0", as
    ''' no equipment chosen. On any error the list is emptied and the error shown, so no other
    ''' department's equipment stays listed.
    ''' </summary>
    Private Sub PopulateEquipmentComboBox(ByVal strQuery As String, ByVal strSelectText As String)
        Try
            Conn = New SqlClient.SqlConnection(strArchiveConnectionString)

            Conn.Open()

            myCommand = New SqlClient.SqlCommand(strQuery, Conn)
            ' Fill appends into ds.Tables(0), which is why ds is cleared at the end of each
            ' successful call.
            adapter.SelectCommand = myCommand
            adapter.Fill(ds)

            adapter.Dispose()
            myCommand.Dispose()
            Conn.Close()

            Dim dt As New DataTable
            dt.Columns.Add("DisplayMember")
            dt.Columns.Add("ValueMember")

            'Create a data row
            Dim row As DataRow = dt.NewRow()
            row("DisplayMember") = strSelectText
            row("ValueMember") = 0
            dt.Rows.Add(row)

            For Each datarow As DataRow In ds.Tables(0).Rows
                'Create a data row
                Dim rowData As DataRow = dt.NewRow()
                rowData("DisplayMember") = datarow.Item("EquipmentName")
                rowData("ValueMember") = datarow.Item("EquipmentMasterId")
                dt.Rows.Add(rowData)
            Next

            ' The binding must be removed first, because Items.Clear raises an error on a
            ' data-bound ComboBox.
            cmbEquipment.DataSource = Nothing
            cmbEquipment.Items.Clear()
            cmbEquipment.DataSource = dt
            cmbEquipment.ValueMember = "ValueMember"
            cmbEquipment.DisplayMember = "DisplayMember"
            ' Selecting the placeholder means no equipment is chosen until the user picks one.
            cmbEquipment.SelectedIndex = 0

            ds.Clear()
            ds.Dispose()
        Catch ex As Exception
            cmbEquipment.DataSource = Nothing
            cmbEquipment.Items.Clear()
            MsgBox(ex.Message)
        Finally
            Conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Appends a timestamped entry to DataLog.txt. The StreamWriter opens in append mode and
    ''' creates the file if it is missing. Both branches write the same text, and any error is
    ''' swallowed so logging never interrupts a revert.
    ''' </summary>
    Protected Sub CreateLog(ByVal strMesaage As String)
        Try
            Dim strFileName As String = Application.StartupPath + "\DataLog.txt"
            Dim FileLogExists As Boolean = System.IO.File.Exists(strFileName)
            Using sw As StreamWriter = New StreamWriter(strFileName, True)
                If Not FileLogExists Then
                    sw.WriteLine(vbCrLf + "Log maintained at-- " + System.DateTime.Now.ToString() + vbCrLf + strMesaage)
                Else
                    sw.WriteLine(vbCrLf + "Log maintained at-- " + System.DateTime.Now.ToString() + vbCrLf + strMesaage)
                End If
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reverts a whole department. It deletes every listed equipment through DeleteEquipmentEntry,
    ''' then the department's users through DeleteUserEntry, and logs only when the user delete
    ''' succeeds.
    ''' </summary>
    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        Try
            If CmbDepartment.SelectedIndex > 0 Then
                Dim status = MessageBox.Show("Are you sure? You want to revert this department\s.", "REVERT UPGRADE", MessageBoxButtons.YesNo)

                If status = DialogResult.No Then
                    MessageBox.Show("Revert process terminated.")

                ElseIf status = DialogResult.Yes Then
                    Cursor.Current = Cursors.WaitCursor
                    ' A count above 1 means at least one real equipment besides the placeholder
                    ' row.
                    If cmbEquipment.Items.Count > 1 Then
                        cmdClose.Enabled = False
                        btnImport.Enabled = False
                        btnEquipmentRevert.Enabled = False

                        ' The placeholder's value "0" is skipped. Each value string is converted
                        ' to the Integer parameter. A failed equipment shows its own message,
                        ' returns False (which is ignored here), and the loop continues.
                        For Each equip As DataRowView In cmbEquipment.Items
                            If equip("ValueMember").ToString <> "0" Then
                                Call DeleteEquipmentEntry(equip("ValueMember").ToString)
                            End If
                        Next

                        For ii As Integer = 0 To cmbEquipment.Items.Count - 1

                        Next

                    Else
                        MsgBox("No related equipments avaialable for revert process.", vbInformation)
                    End If

                    ' Runs even when no equipment was listed. The item text passed in is used only
                    ' in DeleteUserEntry's error message.
                    If DeleteUserEntry(CmbDepartment.Items(CmbDepartment.SelectedIndex).ToString) Then

                        CreateLog("DB Revert Process Done For Department :" & CmbDepartment.Items(CmbDepartment.SelectedIndex).ToString)
                        MsgBox("Revert Process Completed..")
                    End If
                End If
            Else
                MsgBox("Please select Department  to revert the data.", vbInformation)
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Controls are re-enabled on every path, including the ones that never disabled them.
            cmdClose.Enabled = True
            btnImport.Enabled = True
            btnEquipmentRevert.Enabled = True
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Delegate Sub setLabelTxtInvoker(ByVal text As String)
    ''' <summary>
    ''' Safe to call from any thread: off the UI thread it re-invokes itself through the delegate on
    ''' the label's thread. Refresh repaints at once, because the UI thread may be busy running the
    ''' deletes.
    ''' </summary>
    Private Sub setLabelTxt(ByVal text As String)
        If lblStatus.InvokeRequired Then
            lblStatus.Invoke(New setLabelTxtInvoker(AddressOf setLabelTxt), text)
        Else
            lblStatus.Text = text
            lblStatus.Refresh()
        End If
    End Sub

    Private Function TableIfExist(ByVal TableName As String) As Boolean


        ' Matches only user tables (type U) in the dbo schema; returns True when sys.objects has a
        ' row for the name.
        Dim strSQL As String = "SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[" & TableName & "]') AND type in (N'U')"
        Dim dt As DataTable = GetDataTableSql(strSQL, strArchiveConnectionString)

        If dt.Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub bgWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles bgWorker.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub bgWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgWorker.DoWork
    End Sub


    ''' <summary>
    ''' Works out the three-digit UserId prefix for the department. With users, the first three
    ''' digits of its highest UserId are used; for example 10512 gives 105. Without users, the
    ''' highest UserId in the whole archive is taken and its first three digits plus one are used;
    ''' for example 10234 gives 103. Whenever the id has three or fewer characters, the archive-wide
    ''' rule applies, which yields 101 if that maximum is also short.
    ''' </summary>
    Private Function ReturnDeptPrefix(deptId As Integer) As Integer
        Dim strSql As String = String.Empty
        Dim branchdt As DataTable
        Dim Userdt As DataTable
        Dim maxuserId As Integer = 0

        ' GROUP BY returns one row when the department has any user and none otherwise, so the
        ' loop below runs at most once.
        branchdt = GetDataTableSql("select BranchId from UserMaster where BranchId=" + deptId.ToString + " group by BranchId", strArchiveConnectionString)
        If branchdt.Rows.Count = 0 Then
            ' isnull makes the result 0 on an empty table, which has one character and so leads to
            ' 101.
            Userdt = GetDataTableSql("select isnull(Max(UserId),0) as maxUserId from UserMaster ", strArchiveConnectionString)
            If Userdt.Rows.Count > 0 Then
                For Each dr As DataRow In Userdt.Rows
                    If dr("maxUserId").ToString().Length > 3 Then
                        maxuserId = Convert.ToInt32(dr("maxUserId").ToString().Substring(0, 3)) + 1
                    Else
                        maxuserId = 101
                    End If
                Next
            End If

        Else

            For Each dr As DataRow In branchdt.Rows
                Userdt = GetDataTableSql("select isnull(Max(UserId),0) as maxUserId from UserMaster where BranchId=" + dr("BranchId").ToString, strArchiveConnectionString)
                For Each drr As DataRow In Userdt.Rows
                    If drr("maxUserId").ToString().Length > 3 Then
                        maxuserId = Convert.ToInt32(drr("maxUserId").ToString().Substring(0, 3))
                    Else
                        Userdt = GetDataTableSql("select isnull(Max(UserId),0) as maxUserId from UserMaster ", strArchiveConnectionString)
                        If Userdt.Rows.Count > 0 Then
                            For Each drrr As DataRow In Userdt.Rows
                                If drrr("maxUserId").ToString().Length > 3 Then
                                    maxuserId = Convert.ToInt32(drrr("maxUserId").ToString().Substring(0, 3)) + 1
                                Else
                                    maxuserId = 101
                                End If
                            Next
                        End If
                    End If
                Next
            Next
        End If

        Return maxuserId

    End Function

    ''' <summary>
    ''' Deletes the department's users and their audit rows, leaving names ending in Administrator.
    ''' eID is used only in the error message. Returns True only when both deletes finish without an
    ''' exception.
    ''' </summary>
    Private Function DeleteUserEntry(ByVal eID As String) As Boolean
        Dim strSQL As String = ""
        Dim intDeptPrefix As Integer = 0
        Try
            Conn = New SqlClient.SqlConnection(strArchiveConnectionString)
            Conn.Open()

            ' SelectedItem is late-bound here (itemdata is called on Object), which relies on
            ' Option Strict Off; the item is the clsMyList department.
            intDeptPrefix = Me.ReturnDeptPrefix(CmbDepartment.SelectedItem.itemdata)

            ' Must run before the UserMaster delete, because its subquery finds the users through
            ' UserMaster.
            strSQL = "delete from UserMasterAuditTrail where UserId in (select userid from UserMaster where BranchId in(" & CmbDepartment.SelectedItem.itemdata.ToString + ") and  userName not like '%Administrator')"
            myCommand = New SqlClient.SqlCommand(strSQL, Conn)
            myCommand.ExecuteNonQuery()

            ' Deletes the department's users whose id begins with the prefix from
            ' ReturnDeptPrefix. That prefix can come from the whole archive, so the BranchId keeps
            ' other departments' users. Names ending in Administrator are kept.
            strSQL = "delete  from UserMaster where UserId like '" + intDeptPrefix.ToString + "%' and BranchId = @BranchId and  userName not like '%Administrator' "
            myCommand = New SqlClient.SqlCommand(strSQL, Conn)
            myCommand.Parameters.AddWithValue("@BranchId", CmbDepartment.SelectedItem.itemdata)
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("Delete User Entry For " & eID & " Branch. Error:" & ex.Message)
            Return False
        Finally
            Conn.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Removes one equipment. Each of the three per-equipment log tables is dropped only if
    ''' TableIfExist finds it, then rows keyed by the id are deleted, with EquipmentMaster last. The
    ''' steps run without a transaction, so a failure returns False with the earlier steps already
    ''' applied.
    ''' </summary>
    Private Function DeleteEquipmentEntry(ByVal eID As Integer) As Boolean
        Try
            Conn = New SqlClient.SqlConnection(strArchiveConnectionString)
            Conn.Open()

            ' TableIfExist queries through GetDataTableSql, separately from the command run on
            ' Conn.
            If TableIfExist("EquipmentMasterLog_" & eID.ToString()) Then
                Dim strSQL As String = "Drop Table EquipmentMasterLog_" & eID.ToString()
                myCommand = New SqlClient.SqlCommand(strSQL, Conn)
                myCommand.ExecuteNonQuery()
            End If

            If TableIfExist("EquipmentMasterHourlyLog_" & eID.ToString()) Then
                strQuery = "Drop Table EquipmentMasterHourlyLog_" & eID.ToString()
                myCommand = New SqlClient.SqlCommand(strQuery, Conn)
                myCommand.ExecuteNonQuery()
            End If

            If TableIfExist("EquipmentMasterMovingLog_" & eID.ToString()) Then
                strQuery = "Drop Table EquipmentMasterMovingLog_" & eID.ToString()
                myCommand = New SqlClient.SqlCommand(strQuery, Conn)
                myCommand.ExecuteNonQuery()
            End If

            strQuery = "delete from EquipmentMasterAlarmAuditTrail where EquipmentMasterId=" & eID.ToString()
            myCommand = New SqlClient.SqlCommand(strQuery, Conn)
            myCommand.ExecuteNonQuery()


            strQuery = "delete from EquipmentMasterAuditTrail where EquipmentMasterId=" & eID.ToString()
            myCommand = New SqlClient.SqlCommand(strQuery, Conn)
            myCommand.ExecuteNonQuery()

            strQuery = "delete from SMSLog where EquipmentMasterId=" & eID.ToString()
            myCommand = New SqlClient.SqlCommand(strQuery, Conn)
            myCommand.ExecuteNonQuery()

            strQuery = "delete from EquipmentMasterParameter where EquipmentMasterId=" & eID.ToString()
            myCommand = New SqlClient.SqlCommand(strQuery, Conn)
            myCommand.ExecuteNonQuery()

            ' The master row goes last, after every table keyed by its EquipmentMasterId.
            strQuery = "delete from EquipmentMaster where EquipmentMasterId=" & eID.ToString()
            myCommand = New SqlClient.SqlCommand(strQuery, Conn)
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("Delete Equipment Entry For " & eID.ToString() & " Branch. Error:" & ex.Message)
            Return False
        Finally
            Conn.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reverts only the selected equipment. Both combos must hold a real selection: index 0 is the
    ''' placeholder and -1 is no selection.
    ''' </summary>
    Private Sub btnEquipmentRevert_Click(sender As Object, e As EventArgs) Handles btnEquipmentRevert.Click
        If CmbDepartment.SelectedIndex = 0 Or CmbDepartment.SelectedIndex = -1 Then
            MsgBox("Please Select Department Name !")
            Exit Sub
        End If

        If cmbEquipment.SelectedIndex = 0 Or cmbEquipment.SelectedIndex = -1 Then
            MsgBox("Please Select Equipment Name !")
            Exit Sub
        End If

        Dim status = MessageBox.Show("Are you sure? You want to revert this Equipment only.", "REVERT UPGRADE", MessageBoxButtons.YesNo)

        If status = DialogResult.No Then
            MessageBox.Show("Revert process terminated.")
        ElseIf status = DialogResult.Yes Then
            ' SelectedValue is the ValueMember, which is EquipmentMasterId. It is converted to
            ' Int64 and then narrowed to DeleteEquipmentEntry's Integer parameter.
            If DeleteEquipmentEntry(Convert.ToInt64(cmbEquipment.SelectedValue)) Then
                MsgBox("Equipment Name :" + cmbEquipment.Text + " Deleted.")

                ' Logged only when the delete succeeded; the equipment list is not reloaded here.
                CreateLog("DB Revert Process Done For Department - " & CmbDepartment.Items(CmbDepartment.SelectedIndex).ToString & " And Equipment :" + cmbEquipment.Text)

            Else
                MsgBox("Equipment Name :" + cmbEquipment.Text + " Not Deleted.")
            End If
        End If
    End Sub
End Class
