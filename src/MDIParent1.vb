' The MDI main window hosts the analysis, audit-trail and database maintenance forms as child
' windows, each opened by a menu handler that sets MdiParent to this form and shows that form's
' default instance. Loading sets the title, reads the application setup, strips the Close command
' from the system menu and, for users outside group 1, removes the minimize and maximize boxes.
' The process ends through End, either after confirmation in mnuExit or from FormClosing while
' intLogOut is 0. A separate handler copies BusinessUnit and BranchMaster rows from the
' strConnectionString database into the strArchiveConnectionString database through stored
' procedures, using the form-level Conn and myCommand fields.
Imports System.Data.SqlClient

Public Class MDIParent1
    Dim strQuery As String
    Dim MyDataSet As DataSet
    Dim MyDataTable As DataTable
    Dim MyDataAdapter As SqlDataAdapter
    ''' <summary>
    ''' Public so other code can set it; while it keeps its default 0, closing this form terminates
    ''' the whole process, and any other value lets the close go ahead normally.
    ''' </summary>
    Public intLogOut As Integer
    Private blnLoginFocus As Boolean
    Dim clsOpenconnection As New clsConnection
    Dim myReader As SqlDataReader
    Dim myCommand As SqlCommand
    Dim adapter As New SqlDataAdapter
    Dim ds As New DataSet
    ''' <summary>
    ''' Opened and closed only inside the copy handler, where the Finally block closes it again even
    ''' after an error.
    ''' </summary>
    Dim Conn As SqlConnection
    Private m_ChildFormNumber As Integer


    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        'This manage the Exit of the project
        Me.Close()
    End Sub


    Private Sub ToolBarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolBarToolStripMenuItem.Click
    End Sub

    Private Sub StatusBarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatusBarToolStripMenuItem.Click
    End Sub


    Private Sub CascadeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CascadeToolStripMenuItem.Click
        ' This will manages how the form to be automatically arranged
        Me.LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub TileVerticalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TileVerticalToolStripMenuItem.Click
        ' This will manages how the form to be manually arranged 
        Me.LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub TileHorizontalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TileHorizontalToolStripMenuItem.Click
        'This will manages how the form to be manually arranged
        Me.LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Private Sub ArrangeIconsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ArrangeIconsToolStripMenuItem.Click
        'This will manages the Mouse click 
        Me.LayoutMdi(MdiLayout.ArrangeIcons)
    End Sub

    ''' <summary>
    ''' MdiChildren returns an array of the open children, so closing each one while looping does
    ''' not disturb the enumeration.
    ''' </summary>
    Private Sub CloseAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseAllToolStripMenuItem.Click
        'This will manages to close all the form of Child form
        Dim ChildForm As Form
        For Each ChildForm In Me.MdiChildren
            ChildForm.Close()
        Next
    End Sub

    ''' <summary>
    ''' End stops the process at once without cancelling the close, so nothing after this handler
    ''' gets a chance to run once intLogOut is 0.
    ''' </summary>
    Private Sub MDIParent1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
       'This will manage the application to exit

        If intLogOut = 0 Then End

    End Sub

    Private Sub MDIParent1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' strApplicationName also serves as the caption of the exit confirmation box.
        Me.Text = strApplicationName
        strFomrName = Me.Name
        blnLoginFocus = True
        Me.mnuProjectModule.Cursor = Cursors.Hand
        ' Runs before the system menu change, so a failure there still happens with the close
        ' button in place.
        GetApplicationSetup()
        'Remove the close button
        Try
            ' Any exception from these two calls is caught and ignored, which leaves the title-bar
            ' close button as it was.
            Dim hSysMenu As Integer = apiGetSystemMenu(Me.Handle.ToInt32, 0)

            ' Removing the Close command also disables the title-bar close button, so the process
            ' ends only through the Exit items.
            apiRemoveMenu(hSysMenu, SC_CLOSE, MF_BYCOMMAND)
        Catch ex As Exception
        End Try
        ' Only group 1 keeps the minimize and maximize boxes; every other group gets a parent
        ' window that can't be resized that way.
        If gblUserGroupId <> 1 Then
            Me.MaximizeBox = False
            Me.MinimizeBox = False
        End If
    End Sub
    ''' <summary>
    ''' Answering No returns without effect; Yes reaches End, which ends the process directly, so
    ''' intLogOut plays no part in this path.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        If MsgBox("ARE YOU SURE YOU WANT TO EXIT APPLICATION", MsgBoxStyle.YesNo, strApplicationName) = MsgBoxResult.No Then
            Exit Sub
        End If
        End
    End Sub


    ''' <summary>
    ''' Uses the default form instance, so clicking again while the window is open brings up the
    ''' same form rather than a second copy.
    ''' </summary>
    Private Sub mnuDatalog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDatalog.Click
        DataLogAnalysis.MdiParent = Me
        DataLogAnalysis.Show()
    End Sub

    Private Sub mnuAlarmLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlarmLog.Click
        AlarmLogAnalysis.MdiParent = Me
        AlarmLogAnalysis.Show()
    End Sub

    ''' <summary>
    ''' The five audit-trail handlers share one AuditTrailAnalysis default instance and differ only
    ''' in the strType code set before Show: U, E, S, A or EM. Show on a form that is already open
    ''' does not raise Load again, so any Load-time use of strType won't see the newly set code.
    ''' </summary>
    Private Sub mnuUserAuditTrail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUserAuditTrail.Click
        AuditTrailAnalysis.MdiParent = Me
        AuditTrailAnalysis.strType = "U"
        AuditTrailAnalysis.Show()
    End Sub

    Private Sub MenuUpgradeDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuUpgradeDB.Click
        DataUpgrade.MdiParent = Me
        DataUpgrade.Show()
    End Sub

    Private Sub MenuRestoreDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRestoreDB.Click
        RestoreDatabase.MdiParent = Me
        RestoreDatabase.Show()
    End Sub

    Private Sub mnuEquipmentAuditTrail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEquipmentAuditTrail.Click
        AuditTrailAnalysis.MdiParent = Me
        AuditTrailAnalysis.strType = "E"
        AuditTrailAnalysis.Show()
    End Sub

    Private Sub mnuSMSAuditTrail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSMSAuditTrail.Click
        AuditTrailAnalysis.MdiParent = Me
        AuditTrailAnalysis.strType = "S"
        AuditTrailAnalysis.Show()
    End Sub

    Private Sub mnuAlarmAuditTrail_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlarmAuditTrail.Click
        AuditTrailAnalysis.MdiParent = Me
        AuditTrailAnalysis.strType = "A"
        AuditTrailAnalysis.Show()
    End Sub

    Private Sub mnuEmailAuditTrail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEmailAuditTrail.Click
        AuditTrailAnalysis.MdiParent = Me
        AuditTrailAnalysis.strType = "EM"
        AuditTrailAnalysis.Show()
    End Sub
    Private Sub RevertDatabaseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RevertDatabaseToolStripMenuItem.Click

        RevertDatabase.MdiParent = Me
        RevertDatabase.Show()
    End Sub


    ''' <summary>
    ''' Reads every row of both source tables through GetDataTableSql on strConnectionString and
    ''' writes each one to the archive database through Conn, business units first and branches
    ''' second.
    ''' </summary>
    Private Sub CopyGroupsAndDepartmentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyGroupsAndDepartmentsToolStripMenuItem.Click
        Dim strActivationKey As String
        Try
            ' A new connection is made on each click, pointed at the archive database, while reads
            ' still go to strConnectionString.
            Conn = New SqlConnection(strArchiveConnectionString)
            Conn.Open()

            ' isnull with NULL as fallback keeps those columns null; only the ids and
            ' ServiceRestart fall back to 0, and ActivationKey is trimmed on the server.
            MyDataTable = GetDataTableSql("Select isnull(BusinessUnitId,0) as BusinessUnitId,isnull(CompanyId,0) as CompanyId ,isnull(BusinessUnitName,NULL) as BusinessUnitName,isnull(UserId,0) as UserId,isnull(CreationDate,NULL) as CreationDate,isnull(CMDate,NULL) as CMDate,isnull(SoftKey,NULL) as SoftKey,isnull(ltrim(rtrim(ActivationKey)),NULL) as ActivationKey,isnull(ActivationRemainingTime,NULL) as ActivationRemainingTime,isnull(ServiceRestart,0) as ServiceRestart from BusinessUnit", strConnectionString)
            strActivationKey = ""


            For i As Integer = 0 To MyDataTable.Rows.Count - 1
                ' A null key becomes an empty string through ToString, as does a key of only
                ' spaces after trimming, so both are sent as "0".
                If MyDataTable.Rows(i)("ActivationKey").ToString = "" Then
                    strActivationKey = "0"
                Else
                    strActivationKey = MyDataTable.Rows(i)("ActivationKey").ToString
                End If

                ' The leading 0 and the literal '0' are fixed arguments; the source BusinessUnitId
                ' is not sent, and every value goes as a string that SQL Server converts to the
                ' procedure's parameter types.
                strQuery = "EXECUTE BusinessUnit_Manage 0,@BusinessUnitName,@ActivationKey,'0',@ServiceRestart,@CompanyId,@UserId"
                myCommand = New SqlCommand(strQuery, Conn)
                myCommand.Parameters.AddWithValue("@BusinessUnitName", MyDataTable.Rows(i)("BusinessUnitName").ToString)
                myCommand.Parameters.AddWithValue("@ActivationKey", strActivationKey)
                myCommand.Parameters.AddWithValue("@ServiceRestart", MyDataTable.Rows(i)("ServiceRestart").ToString)
                myCommand.Parameters.AddWithValue("@CompanyId", MyDataTable.Rows(i)("CompanyId").ToString)
                myCommand.Parameters.AddWithValue("@UserId", MyDataTable.Rows(i)("UserId").ToString)
                ' Each row is executed on its own with no transaction, so an error partway leaves
                ' the rows before it written to the archive.
                myCommand.ExecuteNonQuery()
            Next
            ' BusinessUnitId is passed straight from the source branch row, so in the archive each
            ' branch carries its source unit id.
            MyDataTable = GetDataTableSql("Select * from BranchMaster", strConnectionString)
            For i As Integer = 0 To MyDataTable.Rows.Count - 1
                ' The empty string and 1001 are fixed arguments sent with every branch row.
                strQuery = "EXECUTE BranchMaster_Manage 0,@BranchName,@BusinessUnitId,@HeaderNote,@FooterNote,@ArchiveMonth,@EmailAlertDelay,@EmailSystem,@EmailTime,@EmailAddress,@SupervisorEmailAddress,@SMSAlertDelay,@SMSSystem, '',@MobileUserName,@ArchiveEmailReminderDate,1001"
                myCommand = New SqlCommand(strQuery, Conn)
                myCommand.Parameters.AddWithValue("@BranchName", MyDataTable.Rows(i)("BranchName").ToString)
                myCommand.Parameters.AddWithValue("@BusinessUnitId", MyDataTable.Rows(i)("BusinessUnitId").ToString)
                myCommand.Parameters.AddWithValue("@HeaderNote", MyDataTable.Rows(i)("HeaderNote").ToString)
                myCommand.Parameters.AddWithValue("@FooterNote", MyDataTable.Rows(i)("FooterNote").ToString)
                myCommand.Parameters.AddWithValue("@ArchiveMonth", MyDataTable.Rows(i)("ArchiveMonth").ToString)
                myCommand.Parameters.AddWithValue("@EmailAlertDelay", MyDataTable.Rows(i)("EmailAlertDelay").ToString)
                myCommand.Parameters.AddWithValue("@EmailSystem", MyDataTable.Rows(i)("EmailSystem").ToString)
                ' Convert.ToDateTime throws on a null EmailTime, which ends the whole copy at this
                ' row. The value is passed as a date with its time of day, whatever the culture.
                myCommand.Parameters.AddWithValue("@EmailTime", Convert.ToDateTime(MyDataTable.Rows(i)("EmailTime")))
                myCommand.Parameters.AddWithValue("@EmailAddress", MyDataTable.Rows(i)("EmailAddress").ToString)
                myCommand.Parameters.AddWithValue("@SupervisorEmailAddress", MyDataTable.Rows(i)("SupervisorEmailAddress").ToString)
                myCommand.Parameters.AddWithValue("@SMSAlertDelay", MyDataTable.Rows(i)("SMSAlertDelay").ToString)
                myCommand.Parameters.AddWithValue("@SMSSystem", MyDataTable.Rows(i)("SMSSystem").ToString)
                myCommand.Parameters.AddWithValue("@MobileUserName", MyDataTable.Rows(i)("MobileUserName").ToString)
                ' ArchiveEmailReminderDate: a null stops the copy as for EmailTime, and only the
                ' date part is sent.
                myCommand.Parameters.AddWithValue("@ArchiveEmailReminderDate", Convert.ToDateTime(MyDataTable.Rows(i)("ArchiveEmailReminderDate")).Date)
                myCommand.ExecuteNonQuery()
            Next
            ' With both tables empty no command was made.
            If myCommand IsNot Nothing Then myCommand.Dispose()
            ' Closing here and again in Finally is harmless, since Close on a closed connection
            ' does nothing.
            Conn.Close()
            MsgBox("Group and Department copied successfully.", MsgBoxStyle.Information)
        Catch ex As Exception
            ' On any error the success message is skipped and only the exception text is shown.
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
        End Try

    End Sub

    Private Sub UpdateGroupId()

    End Sub
 
End Class
