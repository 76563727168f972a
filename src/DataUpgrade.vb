' Copies users and equipment from a source database, read through strDBConnectionString, into an
' archive database reached through strArchiveConnectionString. Every copied id is given a numeric
' department prefix that is typed on the form or proposed from the archive. Each import button
' checks the department and prefix, disables the form's buttons and starts a BackgroundWorker
' whose DoWork calls ImportUser or ImportEquipments through Invoke. ImportUser inserts all users
' and their audit trails under one transaction. ImportEquipments opens a transaction per equipment
' and, after its master row, creates its log tables and copies its parameter list, data log, audit
' trail, alarms and SMS log. The archive writes of both imports attach the shared myTrans, so a
' helper must be called while the right transaction is pending on the same connection.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Public Class DataUpgrade
    ''' <summary>
    ''' Set by btnImport_Click before the worker starts and read by ImportEquipments. An empty
    ''' string copies every source equipment; any other text is appended, unquoted, to the equipment
    ''' select as an EquipmentId filter.
    ''' </summary>
    Dim strEquipmentId As String = ""
    Dim clsOpenconnection As New clsConnection
    Dim myReader As SqlDataReader
    Dim myCommand As SqlCommand
    Dim Conn As SqlConnection
    ''' <summary>
    ''' Shared query text. ImportEquipments builds its equipment select here, and
    ''' EquipMasterlogManage later overwrites it with the data-log select after that select has
    ''' already run. The Strquery declared in ImportUser is a local that hides this field, because
    ''' VB names ignore case.
    ''' </summary>
    Dim strQuery As String
    Dim strComboSelectText As String
    ''' <summary>
    ''' The clsCryptography instance whose Encrypt produces the login-name and password values that
    ''' ImportUser inserts in place of the source text.
    ''' </summary>
    Dim clsCryptography As New clsCryptography
    Dim adapter As New SqlDataAdapter
    Dim ds As New DataSet
    ''' <summary>
    ''' The department item chosen in CmbDepartment, captured by either import button before its
    ''' worker starts. Its ItemData becomes BranchId on inserted users and equipment, and it is the
    ''' branch filter that ReturnCurrentUserId uses when audit and alarm rows are mapped to archive
    ''' users.
    ''' </summary>
    Dim mList As clsMyList
    ''' <summary>
    ''' The department prefix copied from txtDepartmentPrefix when an import starts. Source ids are
    ''' joined after it as text, so prefix 101 and source id 5 give archive id 1015, and the
    ''' per-equipment log table names use that same joined id.
    ''' </summary>
    Dim strPrefix As String
    ''' <summary>
    ''' The single transaction that UpdateTableQuery, ExecuteInsertCommand, CreateTable and both
    ''' stored-procedure helpers attach to their commands. ImportUser and ImportEquipments each
    ''' replace it, so both import buttons disable all three buttons until their import ends.
    ''' </summary>
    Dim myTrans As SqlTransaction

    ''' <summary>
    ''' Draws each line of txtActivityLog into a new PDF with PDFsharp, 40 points apart, then asks
    ''' for a file name, saves the document there and opens it. Any exception, including one raised
    ''' by the save, is shown with its full text, stack trace included.
    ''' </summary>
    Private Sub ExportToPdf()

        Try



            ' nCurPos is the top of the next line in points. nCurLine is one more than the number
            ' of lines drawn so far, and it decides where pages break.
            Dim nCurPos As Integer = 0
            Dim nCurLine As Integer = 1


            'initialize pdf document 
            Dim doc = New PdfSharp.Pdf.PdfDocument()
            doc.Info.Title = "Text File to PDF"
            Dim page = doc.AddPage()
            Dim gfx = PdfSharp.Drawing.XGraphics.FromPdfPage(page)

            ' Under Mono PDFsharp cannot read font files through GDI: the resolver gives them.
            If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing AndAlso Type.GetType("Mono.Runtime") IsNot Nothing Then PdfSharp.Fonts.GlobalFontSettings.FontResolver = New clsFontResolver
            Dim font = New PdfSharp.Drawing.XFont("Verdana", 10, PdfSharp.Drawing.XFontStyle.Regular)

            ' The first line is placed 40 points below the top of the page, the same offset that
            ' each new page resets to.
            nCurPos += 40

            For Each strLine As String In txtActivityLog.Lines

                'start a new page after every 18 lines
                If nCurLine Mod 18 = 0 Then
                    page = doc.AddPage()
                    gfx = PdfSharp.Drawing.XGraphics.FromPdfPage(page)
                    nCurPos = 40
                End If
                nCurLine += 1
                ' Each line is placed 40 points from the left and at nCurPos from the top. The
                ' rectangle is as large as the page, so only its top-left corner sets the
                ' position.
                gfx.DrawString(strLine, font, PdfSharp.Drawing.XBrushes.Black, New PdfSharp.Drawing.XRect(40.0, nCurPos, page.Width.Point, page.Height.Point), PdfSharp.Drawing.XStringFormats.TopLeft)

                nCurPos += 40
            Next

            Dim objSaveFileDialog As New SaveFileDialog
            objSaveFileDialog.ShowDialog()


            Dim filename As String = objSaveFileDialog.FileName

            doc.Save(filename)

            ' Process.Start with a file path opens the saved PDF in the program associated with
            ' the .pdf file type.
            System.Diagnostics.Process.Start(filename)

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


    End Sub
    ''' <summary>
    ''' Fills both combo boxes when the form opens. Both import buttons treat index 0 of these lists
    ''' as the prompt entry rather than as a real department or equipment.
    ''' </summary>
    Private Sub DataUpgrade_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PopulateComboBox(CmbDepartment, "Exec BranchMaster_Populate", "Select Department")
        PopulateRestoreComboBox(cmbEquipment, "Select * from EquipmentMaster Order by EquipmentName", "Select Equipment")
        ' The BackgroundWorkers hand ImportUser and ImportEquipments to the UI thread, where they
        ' set lblStatus, the progress bars and txtActivityLog; this flag stops the check on calls
        ' from other threads.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False ' Allows access from another thread. 

    End Sub
    ''' <summary>
    ''' Validates the form and starts the equipment import on bgWorker. A department must be chosen
    ''' and a prefix typed. For any prefix other than 100, VerifyImportUser must find archive users
    ''' that already carry the prefix, so users of a department are imported before its equipment.
    ''' An exception raised before the worker starts re-enables the three buttons.
    ''' </summary>
    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Try


            If CmbDepartment.SelectedIndex <= 0 Then
                MsgBox("Please Select Department", MsgBoxStyle.Information)
                CmbDepartment.Focus()
                Exit Sub
            End If
            ' Captured here because ImportEquipments writes mList.ItemData into the BranchId of
            ' every equipment row it inserts.
            mList = CType(CmbDepartment.Items(CmbDepartment.SelectedIndex), clsMyList)
            If txtDepartmentPrefix.Text = "" Then
                MsgBox("Please Enter  Department Prefix !", MsgBoxStyle.Information)
                txtDepartmentPrefix.Focus()
                Exit Sub
            End If
            ' Prefix 100 skips the user check. It is also the first prefix that ReturnDeptPrefix
            ' proposes for an archive without prefixed users.
            If txtDepartmentPrefix.Text <> "100" Then

                If VerifyImportUser() = False Then
                    MsgBox("Please Import Respective Users First !", MsgBoxStyle.Information)
                    txtDepartmentPrefix.Focus()
                    Exit Sub
                End If
            End If

            ' Index 0 counts as no equipment chosen, which imports them all.
            If cmbEquipment.SelectedIndex > 0 Then
                strEquipmentId = Convert.ToString(cmbEquipment.SelectedValue)
            Else
                strEquipmentId = ""
            End If

            ' RunWorkerAsync throws while bgWorker is still busy. Disabling the buttons here keeps
            ' a second click from reaching that call during the import.
            cmdClose.Enabled = False
            btnImport.Enabled = False
            btnImportUser.Enabled = False
            bgWorker.WorkerReportsProgress = True
            bgWorker.RunWorkerAsync()

        Catch ex As Exception
            cmdClose.Enabled = True
            btnImport.Enabled = True
            btnImportUser.Enabled = True
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the archive UserMaster already has a user of branch bId whose UserId
    ''' starts with the same three characters as the current prefix, and True when it has none. For
    ''' example, prefix 101 and a stored UserId 1015 give a match, so the user import is refused. A
    ''' prefix longer than three characters can never equal the three-character substring, so it
    ''' yields True. The function declares no return type, so it returns Object, and the caller
    ''' compares that with False.
    ''' </summary>
    Private Function VerifyDuplicateEntry(ByVal bId As Integer)
        ' UserId is cast to text before the substring is taken, so the test works on the id's
        ' leading digits. Quotes in the prefix are doubled before it goes into the SQL text.
        Dim strQuery As String = "select * from UserMaster where BranchId=" & bId.ToString & " and substring(Cast(UserId as varchar(30)),1,3)='" & txtDepartmentPrefix.Text.Replace("'", "''") & "'"

        Dim dt As DataTable = GetDataTableSql(strQuery, strArchiveConnectionString)

        If dt.Rows.Count > 0 Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' True when at least one archive UserId begins with the prefix text, tested with LIKE. Prefix
    ''' 10 would therefore also match ids that start with 100 or 101. Quotes in the prefix are
    ''' doubled before it is placed in the query.
    ''' </summary>
    Private Function VerifyImportUser() As Boolean
        Dim cUid As String = String.Empty
        Dim dt As DataTable = GetDataTableSql("Select UserId as cUID from usermaster where UserId like '" & txtDepartmentPrefix.Text.Replace("'", "''") & "%'", strArchiveConnectionString)
        If dt.Rows.Count = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Proposes the next department prefix from the largest UserId in the archive: its first three
    ''' characters plus one. With a largest id of 10115, the text 101 is read and 102 is returned.
    ''' The assignment of the Substring result to the Integer cuid relies on implicit conversion of
    ''' the text.
    ''' </summary>
    Private Function ReturnDeptPrefix(ByVal deptId As Integer) As Integer
        Dim uid As String = String.Empty
        Dim cuid As Integer = 0
        Dim dt As DataTable
        dt = GetDataTableSql("select isnull(Max(UserId),0) as maxUserId from UserMaster ", strArchiveConnectionString)
        If dt.Rows.Count > 0 Then
            ' An empty UserMaster gives "0". An id shorter than three characters carries no
            ' prefix, so the first prefix, 100, is proposed.
            If dt.Rows(0).Item("maxUserId").ToString.Length < 3 Then Return 100
            cuid = dt.Rows(0).Item("maxUserId").ToString.Substring(0, 3)
            cuid += 1
        End If
        Return cuid
    End Function
    ''' <summary>
    ''' Copies every source user except Administrator into the archive UserMaster, each followed by
    ''' its audit trail, under one transaction on a connection opened here. The first failed insert,
    ''' failed audit trail or exception rolls back the whole run, so the archive receives either all
    ''' of this run's users or none of them. It reads mList and txtDepartmentPrefix as
    ''' btnImportUser_Click left them.
    ''' </summary>
    Private Sub ImportUser()
        Dim Strquery As String = String.Empty
        Dim strerror As String = ""
        Dim strName As String = ""
        Dim strActiveStatus As String = String.Empty
        Dim dRowsTotal As Double = 0
        Dim iStartRow As Long = 0
        Dim dRows, iProgress As Double
        Dim progress As Long
        Dim strDSN As String = strArchiveConnectionString
        Dim strCSVDB As String
        Dim conn As SqlConnection
        conn = New SqlConnection(strDSN)
        conn.Open()
        ' Opened before the Try, so an exception from Open or BeginTransaction leaves the method
        ' without reaching its Catch or Finally.
        myTrans = conn.BeginTransaction("MyTransaction")

        ' Error.txt collects per-user failures. Log.txt is recreated empty at the start of each
        ' run and then gets one entry per user, so after a crash its last entry names the user
        ' that was being processed.
        Dim strerrorfilename As String = Application.StartupPath & "\Error.txt"
        Dim strProgressFileName As String = Application.StartupPath & "\Log.txt"
        Dim myDS As New DataSet

        Try

            ' strQuery here resolves to the local Strquery, because VB names ignore case. The
            ' select reads a GroupId of 0 as 1. The three-part table name fixes the source
            ' database, so the source connection must reach a server that holds it.
            strQuery = " SELECT [UserId],[UserName],[LoginName],[UserPassword],case when [GroupId]=0 then 1 else [GroupId] end as [GroupId],[Comments] " _
                       & " ,[UserStatus],[UserFirstLogin],[UserPasswordChangeDate],[PasswordChangeDuration] " _
                       & " ,[LoginStatus]  FROM [ICDAS2_1_Restore].[dbo].[UserMaster] " _
                       & " where username not in ('Administrator')"

            ' The source rows are read through strDBConnectionString, not through conn, so this
            ' read takes no part in the archive transaction.
            Dim dtExport As DataTable = GetDataTableSql(strQuery, strDBConnectionString)
            If dtExport.Rows.Count > 0 Then
                progress = iProgress
                iProgress = 100 / dtExport.Rows.Count
                ' CreateText creates Log.txt or empties an existing one, so the file holds only
                ' this run's progress.
                Dim swProgress As StreamWriter = IO.File.CreateText(strProgressFileName)
                swProgress.Flush()
                swProgress.Close()
                strPrefix = txtDepartmentPrefix.Text
                ' With n users the bar runs from 0 to n-1 and takes the loop index as its value,
                ' so it is full at the last user.
                ProgressBar1.Maximum = dtExport.Rows.Count - 1

                For i As Integer = 0 To dtExport.Rows.Count - 1
                    Try
                        Strquery = String.Empty

                        ' setLabelTxt repaints the label immediately, which the UI thread, busy
                        ' running this loop, would not otherwise do until the import ends.
                        setLabelTxt("User |" & dtExport.Rows(i)("UserName").ToString)
                        ' Each progress entry is written and the file closed straight away, so the
                        ' file is complete up to the user being processed at any moment.
                        If IO.File.Exists(strProgressFileName) Then
                            swProgress = IO.File.AppendText(strProgressFileName)
                            swProgress.WriteLine(vbCrLf & "User |" & dtExport.Rows(i)("UserName").ToString())
                            swProgress.Flush()
                            swProgress.Close()
                        End If

                        ' AccessibleBranchId, UserType and UserLockCount are fixed literals ('',
                        ' 'D' and 0) written into the statement text; every other column is
                        ' supplied as a parameter.
                        Strquery = " INSERT INTO [ICDAS2_1_Archive].[dbo].[UserMaster] " _
                                   & " ([UserId],[UserGroupId],[BranchId],[AccessibleBranchId],[UserType],[UserName],[LoginName],[UserPassword],[PasswordFrequency],[UserLockCount],[UserStatus])VALUES(" _
                                    & "@UserId,@UserGroupId,@BranchId,'','D' ,@UserName,@LoginName,@UserPassword,@PasswordFrequency,0 ,@UserStatus)"

                        ' conn.CreateCommand ties the command to this run's connection.
                        ' ExecuteInsertCommand adds myTrans when it runs the command and disposes
                        ' it afterwards.
                        Dim cmdUserInsert As SqlCommand = conn.CreateCommand()
                        cmdUserInsert.CommandType = CommandType.Text
                        cmdUserInsert.CommandText = Strquery
                        ' Archive ids join the prefix and the source id as text. Prefix 101 and
                        ' UserId 7 give 1017, and the same joined value is later handed to
                        ' UserAuditTrailManage as the user's new id.
                        cmdUserInsert.Parameters.AddWithValue("@UserId", strPrefix & dtExport.Rows(i)("UserId").ToString())
                        ' Group ids always get the prefix 100, whatever the department. Source
                        ' GroupId 3 gives 1003, and a GroupId of 0, already read as 1 by the
                        ' select, gives 1001.
                        cmdUserInsert.Parameters.AddWithValue("@UserGroupId", "100" & dtExport.Rows(i)("Groupid").ToString())
                        cmdUserInsert.Parameters.AddWithValue("@BranchId", mList.ItemData.ToString())
                        cmdUserInsert.Parameters.AddWithValue("@UserName", dtExport.Rows(i)("UserName").ToString())
                        cmdUserInsert.Parameters.AddWithValue("@LoginName", clsCryptography.Encrypt(dtExport.Rows(i)("LoginName")))
                        cmdUserInsert.Parameters.AddWithValue("@UserPassword", clsCryptography.Encrypt(dtExport.Rows(i)("UserPassword").ToString))
                        ' Copied as read. A NULL duration arrives as DBNull, which AddWithValue
                        ' sends as SQL NULL.
                        cmdUserInsert.Parameters.AddWithValue("@PasswordFrequency", dtExport.Rows(i)("PasswordChangeDuration"))
                        ' IIf converts the status text to Boolean under late binding. Text True
                        ' becomes 1 and False becomes 0, and "1" also counts as True. Text that is
                        ' neither a Boolean nor a number throws, and the Catch below turns that
                        ' into a rollback of the whole run.
                        cmdUserInsert.Parameters.AddWithValue("@UserStatus", IIf(dtExport.Rows(i)("UserStatus").ToString, 1, 0))

                        lblStatus.Text = (i + 1).ToString & "record " & dtExport.Rows(i)("UserName").ToString & ":  Record uploaded / out of " & dtExport.Rows.Count.ToString & " Data "


                        ' When ExecuteInsertCommand fails, it has already shown the database
                        ' message and written the statement to Error.txt, so only the user name is
                        ' reported here before the rollback.
                        If ExecuteInsertCommand(cmdUserInsert) = False Then
                            If strerror = "" Then
                                strerror = dtExport.Rows(i)("UserName").ToString()
                            Else
                                strerror = strerror & ", " & dtExport.Rows(i)("UserName").ToString()
                            End If

                            myTrans.Rollback()
                            MsgBox("Error on" & strerror)
                            Exit Sub
                        End If
                        ' Logged before the audit trail is copied, so this entry stays in the text
                        ' box even when that copy fails and the run is rolled back.
                        ActivityLogEntry("User: " + dtExport.Rows(i)("UserName").ToString() + " Created, ")
                        ' Convert.ToUInt64 of the joined text gives the numeric new id, 1017 for
                        ' prefix 101 and UserId 7. The source UserId selects which audit rows are
                        ' copied. A False result from any audit row rolls back every user of the
                        ' run.
                        If UserAuditTrailManage(Convert.ToUInt64(txtDepartmentPrefix.Text & dtExport.Rows(i)("UserId").ToString()), dtExport.Rows(i)("UserId"), txtDepartmentPrefix.Text, conn) = False Then

                            myTrans.Rollback()
                            MsgBox("Error on " & "User: " + dtExport.Rows(i)("UserName").ToString() + " User Audit Trail ")
                            Exit Sub
                        End If


                    Catch ex As Exception

                        ' A user whose code throws is logged to Error.txt by LoginName, and like
                        ' a failed insert it rolls back every user of this run and stops.
                        If Not IO.File.Exists(strerrorfilename) Then

                            Dim swError As StreamWriter = IO.File.CreateText(strerrorfilename)
                            swError.WriteLine(vbCrLf & "User |" & dtExport.Rows(i)("LoginName").ToString() & vbCrLf & ex.Message)
                            swError.Flush()
                            swError.Close()
                        Else
                            Dim swError As StreamWriter = IO.File.AppendText(strerrorfilename)
                            swError.WriteLine(vbCrLf & "User |" & dtExport.Rows(i)("LoginName").ToString() & vbCrLf & ex.Message)
                            swError.Flush()
                            swError.Close()
                        End If
                        myTrans.Rollback()
                        MsgBox("Error on " & dtExport.Rows(i)("UserName").ToString() & " " & ex.Message)
                        Exit Sub
                    End Try

                    progress += iProgress
                    ProgressBar1.Value = i
                Next
            End If
            If strerror <> "" Then

                myTrans.Rollback()
                MsgBox(strerror & " already exists")
            Else
                progress = 100

                ' Commit makes all users of the run permanent at once, after which both progress
                ' bars are cleared.
                myTrans.Commit()
                MsgBox("User Import Successfull !!")
                ProgressBar1.Value = 0
                ProgressBar2.Value = 0
            End If

            progress = 100

        Catch ex As Exception
            myTrans.Rollback()
            MsgBox(ex.Message)

        Finally
            ' Runs even after the Exit Sub calls above, so the connection is always closed and the
            ' buttons that btnImportUser_Click disabled come back.
            cmdClose.Enabled = True
            btnImport.Enabled = True
            btnImportUser.Enabled = True
            conn.Close()
            conn.Dispose()

        End Try

        ' Reached only when the Try ends without an Exit Sub, that is after a commit or after the
        ' outer Catch. A per-user failure exits earlier, so its activity-log text is not saved to
        ' DataLog.txt.
        If txtActivityLog.Text <> "" Then
            CreateLog(txtActivityLog.Text)
        End If
    End Sub
    ''' <summary>
    ''' Maps a source user name to an archive UserId of branch dId by matching the start of the name
    ''' with LIKE, skipping UserIds 1 and 2. When several users match, as "Op" matches both "Op" and
    ''' "Operator", the id from the last row returned wins. With no match it returns 1. An empty
    ''' name turns the pattern into '%' and matches every user of the branch. Convert.ToInt32 throws
    ''' for an id beyond the Integer range.
    ''' </summary>
    Private Function ReturnCurrentUserId(ByVal uName As String, ByVal dId As Integer) As Integer
        Dim myds As New DataSet
        Dim strQ As String = String.Empty
        Dim intreturnId As Integer = 1
        strQ = "select UserId from UserMaster where userName like '" & uName.Replace("'", "''") & "%' and BranchId=" & dId.ToString & " and UserId not in (1,2)"
        myds = GetDataSetSql(strQ, strArchiveConnectionString)
        If myds.Tables(0).Rows.Count > 0 Then
            Dim dr As DataRow
            For Each dr In myds.Tables(0).Rows
                intreturnId = Convert.ToInt32(dr("UserId"))
            Next
        End If
        Return intreturnId
    End Function
    ''' <summary>
    ''' Copies source equipment into the archive with one transaction per equipment. For each one it
    ''' inserts the master row, creates its three log tables, then runs the parameter list, data
    ''' log, audit trail, alarm and SMS copies. An equipment already present under its prefixed id
    ''' is skipped with a message. A failed master insert, a failed table creation or an exception
    ''' rolls that equipment back and ends the run, while equipment committed before it stays.
    ''' </summary>
    Private Sub ImportEquipments()
        Dim dRowsTotal As Double = 0
        Dim iStartRow As Long = 0
        Dim dRows, iProgress As Double
        Dim progress As Long
        Dim strerrorfilename As String = Application.StartupPath & "\Error.txt"
        Dim strDSN As String
        Dim strProgressFileName As String = Application.StartupPath & "\Log.txt"
        Dim myDS As New DataSet
        Dim strSQL, strError, strName As String
        strQuery = "" : strName = ""
        Dim conn As SqlConnection
        conn = New SqlConnection(strArchiveConnectionString)
        conn.Open()

        Try

            strQuery = "Select [EquipmentId],[EquipmentName],[EquipmentIPAddress],[DoorAccessIpAddress],[DoorAccessId],[EquipmentCode], " _
                       & " [EquipmentType], [NoOfParameter], [NoOfSensors], [EquipmentLogRate], [Description], [EquipmentPLCID], [EquipmentPLCVersion] ,[Status],[CoolingStatus]  from EquipmentMaster "

            ' strEquipmentId is joined without quotes, so it must be the numeric text taken from
            ' cmbEquipment's SelectedValue.
            If strEquipmentId <> "" Then
                strQuery += " where EquipmentId = " & strEquipmentId
            End If

            strPrefix = txtDepartmentPrefix.Text
            Dim dtExport As DataTable = GetDataTableSql(strQuery, strDBConnectionString)
            If dtExport.Rows.Count > 0 Then
                progress = iProgress
                iProgress = 100 / dtExport.Rows.Count
                ' Like ImportUser, this run empties Log.txt and then adds one entry per item. Both
                ' imports also share Error.txt in the program folder.
                Dim swProgress As StreamWriter = IO.File.CreateText(strProgressFileName)
                swProgress.Flush()
                swProgress.Close()
                Control.CheckForIllegalCrossThreadCalls = False ' Allows access from another thread. 
                ' Clearing the activity log here means DataLog.txt receives only this run's
                ' entries, whereas ImportUser appends to whatever the box already holds.
                txtActivityLog.Text = ""
                For i As Integer = 0 To dtExport.Rows.Count - 1
                    ' A fresh transaction for each equipment replaces myTrans, which every helper
                    ' below attaches to its commands. Each pass ends with a Rollback, a Commit or
                    ' an Exit Sub before the next BeginTransaction, because a SqlConnection allows
                    ' only one pending transaction at a time.
                    myTrans = conn.BeginTransaction("MyEquiTransaction")
                    Try
                        strError = String.Empty

                        ' An exception from setting the label is swallowed here, so it never
                        ' reaches the Catch that rolls the equipment back.
                        Try

                            lblStatus.Text = "Equipment |" & dtExport.Rows(i)("EquipmentName").ToString()

                        Catch ex As Exception

                        End Try
                        If IO.File.Exists(strProgressFileName) Then
                            swProgress = IO.File.AppendText(strProgressFileName)
                            swProgress.WriteLine(vbCrLf & "Equipment |" & dtExport.Rows(i)("EquipmentName").ToString())
                            swProgress.Flush()
                            swProgress.Close()
                        End If

                        ' Existence is tested on the prefixed id, 1015 for prefix 101 and source
                        ' id 15. The Int64 is narrowed to EquipmentExists's Integer parameter at
                        ' the call, so an id beyond the Integer range throws here and, through the
                        ' Catch below, ends the run.
                        If EquipmentExists(Convert.ToInt64(strPrefix & dtExport.Rows(i)("EquipmentId").ToString())) = True Then
                            MsgBox("Equipment Already Exist !")
                            ' Continue For skips the Commit at the end of the loop. The Rollback
                            ' has already closed this equipment's transaction, and the next pass
                            ' begins a new one.
                            myTrans.Rollback()
                            Continue For
                        Else

                            ' The two date columns get CONVERT with style 101, which is today's
                            ' date as mm/dd/yyyy text with no time. The access and biometric
                            ' columns get empty strings or 0.
                            strSQL = "INSERT INTO [ICDAS2_1_Archive].[dbo].EquipmentMaster (EquipmentMasterId,BranchId,EquipmentName,EquipmentId, " _
                                               & " ActiveChannel,EquipmnetLogRate,EquipmentType,EquipmentStatus,EquipmentAccessUserName,[Version],EquipmentLastLogDateTime, " _
                                               & " DoorAccessType,BiometricIPAddress,EquipmentAccessUserCode,BiometricBannerText,DoorAccessUserNameDisplay,CreationDate) " _
                                               & " VALUES(@EquipmentMasterId,@BranchId,@EquipmentName," _
                                               & "@EquipmentIPAddress ," _
                                               & "@ActiveChannel," _
                                               & "@EquipmnetLogRate,  " _
                                               & "@EquipmentType," _
                                               & "@EquipmentStatus,''," _
                                               & "@Version," _
                                               & "CONVERT(VARCHAR(23),getdate(),101), '','','','',0," _
                                                & " CONVERT(VARCHAR(23),getdate(),101)" _
                                               & ") "

                            ' The command is created on the run's connection, and
                            ' ExecuteInsertCommand attaches this equipment's transaction to it.
                            Dim cmdEquipmentInsert As SqlCommand = conn.CreateCommand()
                            cmdEquipmentInsert.CommandType = CommandType.Text
                            cmdEquipmentInsert.CommandText = strSQL
                            ' The same joined id that EquipmentExists has just tested. It also
                            ' names the log tables below and becomes the EquipmentMasterId of
                            ' every copied log, audit, alarm and SMS row.
                            cmdEquipmentInsert.Parameters.AddWithValue("@EquipmentMasterId", strPrefix & dtExport.Rows(i)("EquipmentId").ToString())
                            cmdEquipmentInsert.Parameters.AddWithValue("@BranchId", mList.ItemData.ToString())
                            cmdEquipmentInsert.Parameters.AddWithValue("@EquipmentName", dtExport.Rows(i)("EquipmentName").ToString())
                            cmdEquipmentInsert.Parameters.AddWithValue("@EquipmentIPAddress", dtExport.Rows(i)("EquipmentIPAddress").ToString())
                            ' ActiveChannel takes NoOfSensors, the same count that
                            ' EquipMasterlogManage's select uses to fill its numbered columns.
                            cmdEquipmentInsert.Parameters.AddWithValue("@ActiveChannel", dtExport.Rows(i)("Noofsensors"))
                            cmdEquipmentInsert.Parameters.AddWithValue("@EquipmnetLogRate", dtExport.Rows(i)("EquipmentLogRate"))
                            ' Every occurrence of L1 is removed from the code, so a code such as
                            ' HCL1 is stored as type HC. The same stripped code is passed to
                            ' EquipmentMasterParameters further down.
                            cmdEquipmentInsert.Parameters.AddWithValue("@EquipmentType", dtExport.Rows(i)("EquipmentCode").ToString().Replace("L1", String.Empty))
                            ' Late-bound comparison: a source status equal to True gives 1 and
                            ' anything else gives 0. A NULL status makes the comparison throw,
                            ' which ends the run through the Catch below.
                            cmdEquipmentInsert.Parameters.AddWithValue("@EquipmentStatus", IIf(dtExport.Rows(i)("status") = True, 1, 0))
                            cmdEquipmentInsert.Parameters.AddWithValue("@Version", dtExport.Rows(i)("EquipmentPLCVersion"))

                            ' ExecuteInsertCommand has already written the statement and the
                            ' database error to Error.txt. The entry below adds the equipment
                            ' name, and because strError is still empty at this point, the line
                            ' after the name is blank.
                            If ExecuteInsertCommand(cmdEquipmentInsert) = False Then
                                If strName = "" Then
                                    strName = dtExport.Rows(i)("EquipmentName").ToString()
                                Else
                                    strName = strName & ", " & dtExport.Rows(i)("EquipmentName").ToString()
                                End If

                                If Not IO.File.Exists(strerrorfilename) Then

                                    Dim swError As StreamWriter = IO.File.CreateText(strerrorfilename)
                                    swError.WriteLine(vbCrLf & "Equipment |" & dtExport.Rows(i)("EquipmentName").ToString() & vbCrLf & strError)
                                    swError.Flush()
                                    swError.Close()
                                Else
                                    Dim swError As StreamWriter = IO.File.AppendText(strerrorfilename)
                                    swError.WriteLine(vbCrLf & "Equipment |" & dtExport.Rows(i)("EquipmentName").ToString() & vbCrLf & strError)
                                    swError.Flush()
                                    swError.Close()
                                End If
                                myTrans.Rollback()


                                MsgBox("Error on " & strName)
                                Exit Sub
                            End If


                            ' Each of the three tables is named by a fixed stem plus the prefixed
                            ' id, for example EquipmentMasterLog_1015. A table is created only
                            ' when sys.objects has no user table of that name. TableIfExist is
                            ' given the archive connection string rather than conn, while
                            ' CreateTable runs its procedure on conn inside myTrans.
                            If TableIfExist("EquipmentMasterLog_" & strPrefix & dtExport.Rows(i)("EquipmentId").ToString()) = False Then

                                If CreateTable("EquipmentMasterLog_CreateTable", (strPrefix & dtExport.Rows(i)("EquipmentId").ToString()), conn) = False Then
                                    myTrans.Rollback()
                                    MsgBox("Error on EquipmentMasterLog_CreateTable " & strName)
                                    Exit Sub
                                Else
                                    ActivityLogEntry("EquipmentMasterLog table created." & vbCrLf)
                                End If
                            Else
                                ActivityLogEntry("EquipmentMasterLog table already created." & vbCrLf)
                            End If

                            If TableIfExist("EquipmentMasterMovingLog_" & strPrefix & dtExport.Rows(i)("EquipmentId").ToString()) = False Then
                                If CreateTable("EquipmentMasterMovingLog_CreateTable", (strPrefix & dtExport.Rows(i)("EquipmentId").ToString()), conn) = False Then
                                    myTrans.Rollback()
                                    MsgBox("Error on EquipmentMasterMovingLog_CreateTable " & strName)
                                    Exit Sub
                                Else
                                    ActivityLogEntry("EquipmentMasterMovingLog table created." & vbCrLf)
                                End If
                            Else
                                ActivityLogEntry("EquipmentMasterMovingLog table already created." & vbCrLf)
                            End If
                            If TableIfExist("EquipmentMasterHourlyLog_" & strPrefix & dtExport.Rows(i)("EquipmentId").ToString()) = False Then
                                If CreateTable("EquipmentMasterHourlyLog_CreateTable", (strPrefix & dtExport.Rows(i)("EquipmentId").ToString()), conn) = False Then

                                    myTrans.Rollback()
                                    MsgBox("Error on EquipmentMasterHourlyLog_CreateTable " & strName)
                                    Exit Sub
                                Else
                                    ActivityLogEntry("EquipmentMasterHourlyLog table created." & vbCrLf)
                                End If
                            Else
                                ActivityLogEntry("EquipmentMasterHourlyLog table already created." & vbCrLf)
                            End If

                            ' The counts returned by the helpers below only feed the activity log
                            ' and are never checked. Failed row inserts inside them are reported
                            ' and skipped; only an exception from them stops the run.
                            Dim intreturncode As Integer = 0
                            ActivityLogEntry("Equipment " & dtExport.Rows(i)("EquipmentName").ToString() & " Parameter List created " & vbCrLf)
                            intreturncode = EquipmentMasterParameters(Convert.ToInt64(strPrefix & dtExport.Rows(i)("EquipmentId").ToString()), dtExport.Rows(i)("EquipmentId"), _
                                                                      dtExport.Rows(i)("EquipmentCode").ToString().Replace("L1", String.Empty), conn)
                            ActivityLogEntry("Equipment " & dtExport.Rows(i)("EquipmentName").ToString() & " created " & vbCrLf)
                            ' The count logged here is the number of source data-log rows that
                            ' EquipMasterlogManage read, not the number of rows it inserted.
                            intreturncode = EquipMasterlogManage(Convert.ToInt64(strPrefix & dtExport.Rows(i)("EquipmentId").ToString()), dtExport.Rows(i)("EquipmentId"), conn)
                            ActivityLogEntry("Equipment master log  " & intreturncode.ToString() & " uploaded  " & vbCrLf)

                            intreturncode = EquipmentMasterAuditTrail(Convert.ToInt64(strPrefix & dtExport.Rows(i)("EquipmentId").ToString()), dtExport.Rows(i)("EquipmentId"), conn)
                            ActivityLogEntry("Equipment master audit trail  " & intreturncode.ToString() & " uploaded  " & vbCrLf)

                            intreturncode = AlarmAuditTrailManage(Convert.ToInt64(strPrefix & dtExport.Rows(i)("EquipmentId").ToString()) _
                                                                  , dtExport.Rows(i)("EquipmentId"), conn)
                            ActivityLogEntry("Equipment alarm audit trail  " & intreturncode.ToString() & " uploaded " & vbCrLf)

                            intreturncode = SMSLogManage(Convert.ToInt64(strPrefix & dtExport.Rows(i)("EquipmentId").ToString()), dtExport.Rows(i)("EquipmentId"), conn)
                            ActivityLogEntry("Equipment SMS Log " & intreturncode.ToString() & " uploaded  " & vbCrLf)
                        End If

                    Catch ex As Exception

                        If Not IO.File.Exists(strerrorfilename) Then

                            Dim swError As StreamWriter = IO.File.CreateText(strerrorfilename)
                            swError.WriteLine(vbCrLf & "Equipment |" & dtExport.Rows(i)("EquipmentName").ToString() & vbCrLf & ex.Message)
                            swError.Flush()
                            swError.Close()
                        Else
                            Dim swError As StreamWriter = IO.File.AppendText(strerrorfilename)
                            swError.WriteLine(vbCrLf & "Equipment |" & dtExport.Rows(i)("EquipmentName").ToString() & vbCrLf & ex.Message)
                            swError.Flush()
                            swError.Close()
                        End If
                        ' Like the early exits above, an exception rolls back this equipment and
                        ' stops the run.
                        myTrans.Rollback()
                        MsgBox("Error on " & dtExport.Rows(i)("EquipmentName").ToString() & " " & ex.Message)
                        Exit Sub
                    End Try
                    ' Reached only when every step for this equipment returned without an early
                    ' exit or exception, so each equipment is committed on its own.
                    myTrans.Commit()
                Next

                ' Shown when the loop ends, even when some equipment were skipped because they
                ' were already present.
                MsgBox("Data Import Successfull !!")
            End If

        Catch ex As Exception
            ' Rolls back whichever equipment transaction is still open, if any. Equipment
            ' committed earlier in the loop is kept.
            MsgBox(ex.Message)
            If myTrans IsNot Nothing AndAlso myTrans.Connection IsNot Nothing Then myTrans.Rollback()
        Finally
            cmdClose.Enabled = True
            btnImport.Enabled = True
            btnImportUser.Enabled = True
            conn.Close()
            conn.Dispose()
        End Try


        ' As in ImportUser, the activity log reaches DataLog.txt only when the Try ends without an
        ' Exit Sub.
        If txtActivityLog.Text <> "" Then
            CreateLog(txtActivityLog.Text)
        End If
    End Sub
    ''' <summary>
    ''' True when the archive EquipmentMaster has a row whose EquipmentMasterId equals eID. If the
    ''' query throws, the empty Catch lets the function end without a Return. It then yields False,
    ''' the Boolean default, and ImportEquipments goes on to insert the equipment.
    ''' </summary>
    Private Function EquipmentExists(ByVal eID As Integer) As Boolean
        Try
            Dim strQuery As String = "SELECT * FROM Equipmentmaster where EquipmentmasterId=" & eID.ToString()
            Dim dt As DataTable = GetDataTableSql(strQuery, strArchiveConnectionString)
            If dt.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Looks the name up in sys.objects as a user table (type U) in schema dbo. The name is placed
    ''' inside N'[dbo].[...]' without escaping, so it must not contain a quote or a bracket.
    ''' ImportEquipments passes only a fixed stem followed by a numeric id.
    ''' </summary>
    Private Function TableIfExist(ByVal TableName As String) As Boolean
        Dim strQuery As String = "SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[" & TableName & "]') AND type in (N'U')"
        Dim dt As DataTable = GetDataTableSql(strQuery, strArchiveConnectionString)
        If dt.Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If

    End Function
    Private Function CreateTable(ByVal procedureName As String, ByVal tableName As String, ByVal conn As SqlConnection) As Boolean
        Dim cmd As SqlCommand
        Dim strerror As String = String.Empty
        Try
            cmd = conn.CreateCommand()
            cmd.Transaction = myTrans
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = procedureName
            Dim sqlParams(1) As SqlParameter
            ' An input parameter of size 10 sends at most ten characters, so a joined id longer
            ' than ten characters would reach the procedure cut short.
            sqlParams(0) = New SqlParameter("@EquipmentMasterId", SqlDbType.NVarChar, 10)
            sqlParams(0).Value = tableName
            cmd.Parameters.Add(sqlParams(0))
            cmd.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            MsgBox(ex.Message)

            Return False
        Finally

            If conn.State = ConnectionState.Open Then

                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Appends the text to DataLog.txt in the program folder, under a line stamped with the current
    ''' time. The StreamWriter's True argument appends to the file and creates it when it is
    ''' missing. Any I/O error is swallowed, so a failed write leaves no trace.
    ''' </summary>
    Protected Sub CreateLog(ByVal strMesaage As String)
        Try
            Dim strLogFileName As String = Application.StartupPath & "\DataLog.txt"


            Using sw As New IO.StreamWriter(strLogFileName, True)

                sw.WriteLine(vbCrLf + "Log maintained at-- " + Date.Now.ToString() + vbCrLf + strMesaage)


            End Using
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Copies the data log of one source equipment into the archive table EquipmentMasterLog_
    ''' followed by EquipmentMasterId, one INSERT per archive row, built by ReturnInsertQuery. Each
    ''' source row holds one parameter's values. HC and DC merge neighbouring rows that share a
    ''' LogDateTime two to an archive row, PS three and PHS four, and CI keeps one to one. It
    ''' returns the source row count, so 8 HC rows merged in pairs report 8 while 4 rows are
    ''' inserted.
    ''' </summary>
    Private Function EquipMasterlogManage(ByRef EquipmentMasterId As Int64, ByRef EquipmentId As String, ByVal conn As SqlConnection) As Integer
        Dim intThirdRowDiffers As Integer = 0
        Dim countCheck As Integer = 0
        Dim intParam As Integer = 0
        Dim intSensor As Integer = 0
        Dim intSecondRowDiffers As Integer = 0
        Dim intNextRowDiffers As Integer = 0
        Dim objds As New DataSet
        Dim dRowsTotal As Long
        Dim progressCount As Integer
        ' The CASE columns repeat each row's set value, limits and the first letter of its display
        ' name as numbered columns, zero or empty beyond the equipment's NoOfSensors. These
        ' numbered copies exist only for 1 to 10. The select has no ORDER BY, so the merging below
        ' relies on the server returning the rows of one reading next to each other.
        strQuery = "Select " _
                   & " EMP.ParameterDisplayName," _
                   & " EM.NoOfSensors," _
                   & " EM.NoOfParameter," _
                   & " EDL.*, " _
                   & "(Select distinct Equipmentcode from  EquipmentCodeMaster where EquipmentType=EQP.EquipmentType) as Equipmentcode," _
                   & "(Case when EQP.Noofsensors >=1 then EDL.Parametersetvalue else 0 END) as Parametersetvalue1," _
                   & "(Case when EQP.Noofsensors >=2 then EDL.Parametersetvalue else 0 END) as Parametersetvalue2 ," _
                   & "(Case when EQP.Noofsensors >=3 then EDL.Parametersetvalue else 0 END) as Parametersetvalue3 ," _
                   & "(Case when EQP.Noofsensors >=4 then EDL.Parametersetvalue else 0 END) as Parametersetvalue4 ," _
                   & "(Case when EQP.Noofsensors >=5 then EDL.Parametersetvalue else 0 END) as Parametersetvalue5 ," _
                   & "(Case when EQP.Noofsensors >=6 then EDL.Parametersetvalue else 0 END) as Parametersetvalue6 ," _
                   & "(Case when EQP.Noofsensors >=7 then EDL.Parametersetvalue else 0 END) as Parametersetvalue7 ," _
                   & "(Case when EQP.Noofsensors >=8 then EDL.Parametersetvalue else 0 END) as Parametersetvalue8 ," _
                   & "(Case when EQP.Noofsensors >=9 then EDL.Parametersetvalue else 0 END) as Parametersetvalue9 ," _
                   & "(Case when EQP.Noofsensors >=10 then EDL.Parametersetvalue else 0 END) as Parametersetvalue10," _
                   & "(Case when EQP.Noofsensors >=1 then EDL.ParameterLowerLimit else 0 END) as ParameterLowerLimit1," _
                   & "(Case when EQP.Noofsensors >=2then EDL.ParameterLowerLimit else 0 END) as ParameterLowerLimit2 ," _
                   & "(Case when EQP.Noofsensors >=3 then EDL.ParameterLowerLimit else 0 END) as ParameterLowerLimit3 ," _
                   & "(Case when EQP.Noofsensors >=4 then EDL.ParameterLowerLimit else 0 END) as ParameterLowerLimit4 ," _
                   & "(Case when EQP.Noofsensors >=5 then EDL.ParameterLowerLimit else 0 END) as ParameterLowerLimit5 ," _
                   & "(Case when EQP.Noofsensors >=6 then EDL.ParameterLowerLimit else 0 END) as ParameterLowerLimit6 ," _
                   & "(Case when EQP.Noofsensors >=7 then EDL.ParameterLowerLimit else 0 END) as ParameterLowerLimit7 ," _
                   & "(Case when EQP.Noofsensors >=8 then EDL.ParameterLowerLimit else 0 END) as ParameterLowerLimit8 ," _
                   & "(Case when EQP.Noofsensors >=9 then EDL.ParameterLowerLimit else 0 END) as ParameterLowerLimit9 ," _
                   & "(Case when EQP.Noofsensors >=10 then EDL.ParameterLowerLimit else 0 END) as ParameterLowerLimit10," _
                   & "(Case when EQP.Noofsensors >=1 then EDL.ParameterUpperLimit else 0 END) as ParameterUpperLimit1," _
                   & "(Case when EQP.Noofsensors >=2then EDL.ParameterUpperLimit else 0 END) as ParameterUpperLimit2 ," _
                   & "(Case when EQP.Noofsensors >=3 then EDL.ParameterUpperLimit else 0 END) as ParameterUpperLimit3 ," _
                   & "(Case when EQP.Noofsensors >=4 then EDL.ParameterUpperLimit else 0 END) as ParameterUpperLimit4 ," _
                   & "(Case when EQP.Noofsensors >=5 then EDL.ParameterUpperLimit else 0 END) as ParameterUpperLimit5 ," _
                   & "(Case when EQP.Noofsensors >=6 then EDL.ParameterUpperLimit else 0 END) as ParameterUpperLimit6 ," _
                   & "(Case when EQP.Noofsensors >=7 then EDL.ParameterUpperLimit else 0 END) as ParameterUpperLimit7 ," _
                   & "(Case when EQP.Noofsensors >=8 then EDL.ParameterUpperLimit else 0 END) as ParameterUpperLimit8 ," _
                   & "(Case when EQP.Noofsensors >=9 then EDL.ParameterUpperLimit else 0 END) as ParameterUpperLimit9 ," _
                   & "(Case when EQP.Noofsensors >=10 then EDL.ParameterUpperLimit else 0 END) as ParameterUpperLimit10," _
                   & "(Case when EQP.Noofsensors >=1 then left(EMP.ParameterDisplayName,1) else '' END) as ParameterDisplayName1," _
                   & "(Case when EQP.Noofsensors >=2then left(EMP.ParameterDisplayName,1) else '' END) as ParameterDisplayName2 ," _
                   & "(Case when EQP.Noofsensors >=3 then left(EMP.ParameterDisplayName,1) else '' END) as ParameterDisplayName3 ," _
                   & "(Case when EQP.Noofsensors >=4 then left(EMP.ParameterDisplayName,1) else '' END) as ParameterDisplayName4 ," _
                   & "(Case when EQP.Noofsensors >=5 then left(EMP.ParameterDisplayName,1) else '' END) as ParameterDisplayName5 ," _
                   & "(Case when EQP.Noofsensors >=6 then left(EMP.ParameterDisplayName,1) else '' END) as ParameterDisplayName6 ," _
                   & "(Case when EQP.Noofsensors >=7 then left(EMP.ParameterDisplayName,1) else '' END) as ParameterDisplayName7 ," _
                   & "(Case when EQP.Noofsensors >=8 then left(EMP.ParameterDisplayName,1) else '' END) as ParameterDisplayName8 ," _
                   & "(Case when EQP.Noofsensors >=9 then left(EMP.ParameterDisplayName,1) else '' END) as ParameterDisplayName9 ," _
                   & "(Case when EQP.Noofsensors >=10 then left(EMP.ParameterDisplayName,1) else '' END) as ParameterDisplayName10 " _
                   & "from EquipmentDataLog EDL" _
                   & " Inner join EquipmentMasterParameter EMP ON EDL.EquipmentMasterParameterid=EMP.EquipmentMasterParameterid " _
                   & " Inner Join equipmentmaster EQP ON EQP.Equipmentid=EDL.Equipmentid " _
                   & " Inner Join EquipmentMaster EM ON EM.EQuipmentId=EMP.EquipmentId"

        ' EquipmentId is joined without quotes, so it must be the numeric source id.
        strQuery += " where EDL.EquipmentId =" & EquipmentId

        ' Read through strDBConnectionString, the source, while every insert of this function goes
        ' through conn and myTrans.
        objds = GetDataSetSql(strQuery, strDBConnectionString)

        countCheck = 0

        Me.ProgressBar2.Value = 0
        Me.ProgressBar2.Maximum = objds.Tables(0).Rows.Count
        Dim intLastRow As Integer = 0
        ' An equipment with no log rows has nothing to copy, and its audit trail, alarms and SMS
        ' still follow in ImportEquipments.
        If objds.Tables(0).Rows.Count = 0 Then Return 0
        ' Every code runs to the last row: a row that a reading would take past the end of the
        ' table counts as another reading, so an incomplete last reading is still written, with
        ' "0" in its missing slots.
        intLastRow = objds.Tables(0).Rows.Count - 1
        ' For...Next evaluates intLastRow once, before the first pass. The increments of l
        ' near the end of the body add to the loop's own step, so one pass can use up to four
        ' source rows.
        For l As Integer = 0 To intLastRow
            Dim Strquery As String = String.Empty
            ' Rebuilt on every pass. Slot 0 is the archive id and slot 1 the time. Then come five
            ' groups of twenty: 2 to 21 sensor values, 22 to 41 lower limits, 42 to 61 upper
            ' limits, 62 to 81 display letters and 82 to 101 set values. Slot 102 is the review
            ' status. The parameters are never attached to a command, so their types and sizes do
            ' not affect the generated text.
            Dim sqlParams(104) As SqlParameter

            sqlParams(0) = New SqlParameter("@EquipmentMasterId", SqlDbType.BigInt, 0)
            sqlParams(1) = New SqlParameter("@LogDateTime", SqlDbType.DateTime, 0)
            sqlParams(2) = New SqlParameter("@SensorValue1", SqlDbType.NVarChar, 10)
            sqlParams(3) = New SqlParameter("@SensorValue2", SqlDbType.NVarChar, 10)
            sqlParams(4) = New SqlParameter("@SensorValue3", SqlDbType.NVarChar, 10)
            sqlParams(5) = New SqlParameter("@SensorValue4", SqlDbType.NVarChar, 10)
            sqlParams(6) = New SqlParameter("@SensorValue5", SqlDbType.NVarChar, 10)
            sqlParams(7) = New SqlParameter("@SensorValue6", SqlDbType.NVarChar, 10)
            sqlParams(8) = New SqlParameter("@SensorValue7", SqlDbType.NVarChar, 10)
            sqlParams(9) = New SqlParameter("@SensorValue8", SqlDbType.NVarChar, 10)
            sqlParams(10) = New SqlParameter("@SensorValue9", SqlDbType.NVarChar, 10)
            sqlParams(11) = New SqlParameter("@SensorValue10", SqlDbType.NVarChar, 10)
            sqlParams(12) = New SqlParameter("@SensorValue11", SqlDbType.NVarChar, 10)
            sqlParams(13) = New SqlParameter("@SensorValue12", SqlDbType.NVarChar, 10)
            sqlParams(14) = New SqlParameter("@SensorValue13", SqlDbType.NVarChar, 10)
            sqlParams(15) = New SqlParameter("@SensorValue14", SqlDbType.NVarChar, 10)
            sqlParams(16) = New SqlParameter("@SensorValue15", SqlDbType.NVarChar, 10)
            sqlParams(17) = New SqlParameter("@SensorValue16", SqlDbType.NVarChar, 10)
            sqlParams(18) = New SqlParameter("@SensorValue17", SqlDbType.NVarChar, 10)
            sqlParams(19) = New SqlParameter("@SensorValue18", SqlDbType.NVarChar, 10)
            sqlParams(20) = New SqlParameter("@SensorValue19", SqlDbType.NVarChar, 10)
            sqlParams(21) = New SqlParameter("@SensorValue20", SqlDbType.NVarChar, 10)
            sqlParams(22) = New SqlParameter("@SensorLowerValue1", SqlDbType.NVarChar, 10)
            sqlParams(23) = New SqlParameter("@SensorLowerValue2", SqlDbType.NVarChar, 10)
            sqlParams(24) = New SqlParameter("@SensorLowerValue3", SqlDbType.NVarChar, 10)
            sqlParams(25) = New SqlParameter("@SensorLowerValue4", SqlDbType.NVarChar, 10)
            sqlParams(26) = New SqlParameter("@SensorLowerValue5", SqlDbType.NVarChar, 10)
            sqlParams(27) = New SqlParameter("@SensorLowerValue6", SqlDbType.NVarChar, 10)
            sqlParams(28) = New SqlParameter("@SensorLowerValue7", SqlDbType.NVarChar, 10)
            sqlParams(29) = New SqlParameter("@SensorLowerValue8", SqlDbType.NVarChar, 10)
            sqlParams(30) = New SqlParameter("@SensorLowerValue9", SqlDbType.NVarChar, 10)
            sqlParams(31) = New SqlParameter("@SensorLowerValue10", SqlDbType.NVarChar, 10)
            sqlParams(32) = New SqlParameter("@SensorLowerValue11", SqlDbType.NVarChar, 10)
            sqlParams(33) = New SqlParameter("@SensorLowerValue12", SqlDbType.NVarChar, 10)
            sqlParams(34) = New SqlParameter("@SensorLowerValue13", SqlDbType.NVarChar, 10)
            sqlParams(35) = New SqlParameter("@SensorLowerValue14", SqlDbType.NVarChar, 10)
            sqlParams(36) = New SqlParameter("@SensorLowerValue15", SqlDbType.NVarChar, 10)
            sqlParams(37) = New SqlParameter("@SensorLowerValue16", SqlDbType.NVarChar, 10)
            sqlParams(38) = New SqlParameter("@SensorLowerValue17", SqlDbType.NVarChar, 10)
            sqlParams(39) = New SqlParameter("@SensorLowerValue18", SqlDbType.NVarChar, 10)
            sqlParams(40) = New SqlParameter("@SensorLowerValue19", SqlDbType.NVarChar, 10)
            sqlParams(41) = New SqlParameter("@SensorLowerValue20", SqlDbType.NVarChar, 10)
            sqlParams(42) = New SqlParameter("@SensorUpperValue1", SqlDbType.NVarChar, 10)
            sqlParams(43) = New SqlParameter("@SensorUpperValue2", SqlDbType.NVarChar, 10)
            sqlParams(44) = New SqlParameter("@SensorUpperValue3", SqlDbType.NVarChar, 10)
            sqlParams(45) = New SqlParameter("@SensorUpperValue4", SqlDbType.NVarChar, 10)
            sqlParams(46) = New SqlParameter("@SensorUpperValue5", SqlDbType.NVarChar, 10)
            sqlParams(47) = New SqlParameter("@SensorUpperValue6", SqlDbType.NVarChar, 10)
            sqlParams(48) = New SqlParameter("@SensorUpperValue7", SqlDbType.NVarChar, 10)
            sqlParams(49) = New SqlParameter("@SensorUpperValue8", SqlDbType.NVarChar, 10)
            sqlParams(50) = New SqlParameter("@SensorUpperValue9", SqlDbType.NVarChar, 10)
            sqlParams(51) = New SqlParameter("@SensorUpperValue10", SqlDbType.NVarChar, 10)
            sqlParams(52) = New SqlParameter("@SensorUpperValue11", SqlDbType.NVarChar, 10)
            sqlParams(53) = New SqlParameter("@SensorUpperValue12", SqlDbType.NVarChar, 10)
            sqlParams(54) = New SqlParameter("@SensorUpperValue13", SqlDbType.NVarChar, 10)
            sqlParams(55) = New SqlParameter("@SensorUpperValue14", SqlDbType.NVarChar, 10)
            sqlParams(56) = New SqlParameter("@SensorUpperValue15", SqlDbType.NVarChar, 10)
            sqlParams(57) = New SqlParameter("@SensorUpperValue16", SqlDbType.NVarChar, 10)
            sqlParams(58) = New SqlParameter("@SensorUpperValue17", SqlDbType.NVarChar, 10)
            sqlParams(59) = New SqlParameter("@SensorUpperValue18", SqlDbType.NVarChar, 10)
            sqlParams(60) = New SqlParameter("@SensorUpperValue19", SqlDbType.NVarChar, 10)
            sqlParams(61) = New SqlParameter("@SensorUpperValue20", SqlDbType.NVarChar, 10)
            sqlParams(62) = New SqlParameter("@SensorType1", SqlDbType.NVarChar, 5)
            sqlParams(63) = New SqlParameter("@SensorType2", SqlDbType.NVarChar, 5)
            sqlParams(64) = New SqlParameter("@SensorType3", SqlDbType.NVarChar, 5)
            sqlParams(65) = New SqlParameter("@SensorType4", SqlDbType.NVarChar, 5)
            sqlParams(66) = New SqlParameter("@SensorType5", SqlDbType.NVarChar, 5)
            sqlParams(67) = New SqlParameter("@SensorType6", SqlDbType.NVarChar, 5)
            sqlParams(68) = New SqlParameter("@SensorType7", SqlDbType.NVarChar, 5)
            sqlParams(69) = New SqlParameter("@SensorType8", SqlDbType.NVarChar, 5)
            sqlParams(70) = New SqlParameter("@SensorType9", SqlDbType.NVarChar, 5)
            sqlParams(71) = New SqlParameter("@SensorType10", SqlDbType.NVarChar, 5)
            sqlParams(72) = New SqlParameter("@SensorType11", SqlDbType.NVarChar, 5)
            sqlParams(73) = New SqlParameter("@SensorType12", SqlDbType.NVarChar, 5)
            sqlParams(74) = New SqlParameter("@SensorType13", SqlDbType.NVarChar, 5)
            sqlParams(75) = New SqlParameter("@SensorType14", SqlDbType.NVarChar, 5)
            sqlParams(76) = New SqlParameter("@SensorType15", SqlDbType.NVarChar, 5)
            sqlParams(77) = New SqlParameter("@SensorType16", SqlDbType.NVarChar, 5)
            sqlParams(78) = New SqlParameter("@SensorType17", SqlDbType.NVarChar, 5)
            sqlParams(79) = New SqlParameter("@SensorType18", SqlDbType.NVarChar, 5)
            sqlParams(80) = New SqlParameter("@SensorType19", SqlDbType.NVarChar, 5)
            sqlParams(81) = New SqlParameter("@SensorType20", SqlDbType.NVarChar, 5)
            sqlParams(82) = New SqlParameter("@SensorSetValue1", SqlDbType.NVarChar, 10)
            sqlParams(83) = New SqlParameter("@SensorSetValue2", SqlDbType.NVarChar, 10)
            sqlParams(84) = New SqlParameter("@SensorSetValue3", SqlDbType.NVarChar, 10)
            sqlParams(85) = New SqlParameter("@SensorSetValue4", SqlDbType.NVarChar, 10)
            sqlParams(86) = New SqlParameter("@SensorSetValue5", SqlDbType.NVarChar, 10)
            sqlParams(87) = New SqlParameter("@SensorSetValue6", SqlDbType.NVarChar, 10)
            sqlParams(88) = New SqlParameter("@SensorSetValue7", SqlDbType.NVarChar, 10)
            sqlParams(89) = New SqlParameter("@SensorSetValue8", SqlDbType.NVarChar, 10)
            sqlParams(90) = New SqlParameter("@SensorSetValue9", SqlDbType.NVarChar, 10)
            sqlParams(91) = New SqlParameter("@SensorSetValue10", SqlDbType.NVarChar, 10)
            sqlParams(92) = New SqlParameter("@SensorSetValue11", SqlDbType.NVarChar, 10)
            sqlParams(93) = New SqlParameter("@SensorSetValue12", SqlDbType.NVarChar, 10)
            sqlParams(94) = New SqlParameter("@SensorSetValue13", SqlDbType.NVarChar, 10)
            sqlParams(95) = New SqlParameter("@SensorSetValue14", SqlDbType.NVarChar, 10)
            sqlParams(96) = New SqlParameter("@SensorSetValue15", SqlDbType.NVarChar, 10)
            sqlParams(97) = New SqlParameter("@SensorSetValue16", SqlDbType.NVarChar, 10)
            sqlParams(98) = New SqlParameter("@SensorSetValue17", SqlDbType.NVarChar, 10)
            sqlParams(99) = New SqlParameter("@SensorSetValue18", SqlDbType.NVarChar, 10)
            sqlParams(100) = New SqlParameter("@SensorSetValue19", SqlDbType.NVarChar, 10)
            sqlParams(101) = New SqlParameter("@SensorSetValue20", SqlDbType.NVarChar, 10)
            sqlParams(102) = New SqlParameter("@ReviewedApprovedStatus", SqlDbType.TinyInt, 0)
            sqlParams(103) = New SqlParameter("@ReturnMessage", SqlDbType.VarChar, 255)
            sqlParams(103).Direction = ParameterDirection.Output
            sqlParams(104) = New SqlParameter("@ReturnCode", SqlDbType.Int)
            sqlParams(104).Direction = ParameterDirection.Output
            sqlParams(0).Value = EquipmentMasterId
            ' Only row l's time is used, since merged rows share the same time text. It is sent as
            ' text with the month abbreviated in the current culture's language.
            sqlParams(1).Value = CDate(objds.Tables(0).Rows(l)("LogDateTime")).ToString("dd-MMM-yyyy HH:mm:ss")
            lblStatus.Text = objds.Tables(0).Rows(l)("Equipmentcode").ToString() & ": " & (l + 1).ToString & " Record uploaded / out of " & objds.Tables(0).Rows.Count.ToString & " Data "
            ' A NULL Equipmentcode makes these late-bound comparisons throw outside any Try here.
            ' The exception leaves the function, and ImportEquipments rolls the equipment back. A
            ' code that matches none of the branches leaves slots 2 to 101 without values, and
            ' ReturnInsertQuery writes those as ''.
            If objds.Tables(0).Rows(l)("Equipmentcode") = "CI" Then

                intParam = 2
                intSensor = 1
                Do While intParam <= 21
                    ' NoOfSensors is compared with the sensor number under late binding. With
                    ' NoOfSensors 4, sensors 1 to 4 fill slots 2 to 5 and slots 6 to 21 get "0.0".
                    If objds.Tables(0).Rows(l)("NoOfSensors") >= intSensor Then
                        ' FormatNumber with one decimal, no leading digit and no grouping turns
                        ' 23.46 into 23.5 and 0.4 into .4.
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("SensorValue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                    Else
                        sqlParams(intParam).Value = "0.0"
                    End If
                    intSensor = intSensor + 1
                    intParam += 1
                Loop

                intParam = 22
                intSensor = 1
                Do While intParam <= 41
                    If objds.Tables(0).Rows(l)("NoOfSensors") >= intSensor Then
                        ' The numbered limit columns from the select exist only for 1 to 10, so
                        ' this read stays in range only while NoOfSensors is at most 10.
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("ParameterLowerLimit" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                    Else
                        sqlParams(intParam).Value = "0.0"
                    End If
                    intSensor = intSensor + 1
                    intParam += 1
                Loop
                intParam = 42
                intSensor = 1
                Do While intParam <= 61
                    If objds.Tables(0).Rows(l)("NoOfSensors") >= intSensor Then
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("ParameterUpperLimit" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                    Else
                        sqlParams(intParam).Value = "0.0"
                    End If
                    intSensor = intSensor + 1
                    intParam += 1
                Loop

                intParam = 62
                intSensor = 1
                Do While intParam <= 81
                    If objds.Tables(0).Rows(l)("NoOfSensors") >= intSensor Then

                        ' Display slots get the first letter that the select cut from
                        ' ParameterDisplayName, or empty text beyond NoOfSensors.
                        sqlParams(intParam).Value = objds.Tables(0).Rows(l)("ParameterDisplayName" & intSensor.ToString).ToString
                    Else
                        sqlParams(intParam).Value = String.Empty
                    End If
                    intSensor = intSensor + 1
                    intParam += 1
                Loop
                intParam = 82
                intSensor = 1
                Do While intParam <= 101
                    If objds.Tables(0).Rows(l)("NoOfSensors") >= intSensor Then
                        ' Set-value slots beyond NoOfSensors get empty text rather than the "0.0"
                        ' used in the other numeric groups. ReturnInsertQuery writes the empty
                        ' text as '' and "0.0" as '0.0'.
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("Parametersetvalue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                    Else
                        sqlParams(intParam).Value = String.Empty
                    End If
                    intSensor = intSensor + 1
                    intParam += 1
                Loop

            ElseIf objds.Tables(0).Rows(l)("Equipmentcode") = "HC" Or objds.Tables(0).Rows(l)("Equipmentcode") = "DC" Then
                ' intNextRowDiffers is reset for every HC or DC row. It is set to 1 when row l+1
                ' has a different time.
                intParam = 2
                intSensor = 1
                intNextRowDiffers = 0
                Do While intParam <= 21
                    ' HC and DC fill sensors 1 up to NoOfSensors / NoOfParameter, a floating
                    ' division. NoOfSensors 4 and NoOfParameter 2 give 2, so sensor 1 takes slots
                    ' 2 and 3 and sensor 2 takes slots 4 and 5. A sensor past the ratio sets only
                    ' its first slot to "0"; the slot after it keeps no value, which
                    ' ReturnInsertQuery writes as ''.
                    If objds.Tables(0).Rows(l)("NoOfSensors") / objds.Tables(0).Rows(l)("NoOfParameter") >= intSensor Then
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("SensorValue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        ' Pairs row l with row l+1 when both have the same LogDateTime text. Each
                        ' sensor then fills two neighbouring slots: first row l's value, then row
                        ' l+1's. When the times differ, the second slot gets "0" and
                        ' intNextRowDiffers = 1, so the advance below does not skip row l+1.
                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = FormatNumber(objds.Tables(0).Rows(l + 1)("SensorValue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = "0"
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 1
                    intParam = intParam + 1
                Loop

                ' The limit, display and set-value loops repeat the same pairing and also set
                ' intNextRowDiffers, so a time mismatch found in any group marks the whole pass.
                intParam = 22
                intSensor = 1
                Do While intParam <= 41
                    If objds.Tables(0).Rows(l)("NoOfSensors") / objds.Tables(0).Rows(l)("NoOfParameter") >= intSensor Then
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("ParameterLowerLimit" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = FormatNumber(objds.Tables(0).Rows(l + 1)("ParameterLowerLimit" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = "0"
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 1
                    intParam = intParam + 1
                Loop
                intParam = 42
                intSensor = 1
                Do While intParam <= 61
                    If objds.Tables(0).Rows(l)("NoOfSensors") / objds.Tables(0).Rows(l)("NoOfParameter") >= intSensor Then
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("ParameterUpperLimit" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = FormatNumber(objds.Tables(0).Rows(l + 1)("ParameterUpperLimit" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = "0"
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 1
                    intParam = intParam + 1
                Loop
                intParam = 62
                intSensor = 1
                Do While intParam <= 81
                    If objds.Tables(0).Rows(l)("NoOfSensors") / objds.Tables(0).Rows(l)("NoOfParameter") >= intSensor Then
                        sqlParams(intParam).Value = objds.Tables(0).Rows(l)("ParameterDisplayName" & intSensor.ToString).ToString
                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = objds.Tables(0).Rows(l + 1)("ParameterDisplayName" & intSensor.ToString).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = String.Empty
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 1
                    intParam = intParam + 1
                Loop
                intParam = 82
                intSensor = 1
                Do While intParam <= 101
                    If objds.Tables(0).Rows(l)("NoOfSensors") / objds.Tables(0).Rows(l)("NoOfParameter") >= intSensor Then
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("Parametersetvalue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = FormatNumber(objds.Tables(0).Rows(l + 1)("Parametersetvalue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = String.Empty
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 1
                    intParam = intParam + 1
                Loop
            ElseIf objds.Tables(0).Rows(l)("Equipmentcode") = "PS" Then 'for PS
                ' PS rows are merged in threes. Sensor k of rows l, l+1 and l+2 goes to three
                ' neighbouring slots. With NoOfSensors 3, sensors 1 and 2 fill SensorValue1 to
                ' SensorValue6. intNextRowDiffers and intSecondRowDiffers record a time mismatch
                ' at l+1 and l+2.
                intParam = 2
                intSensor = 1
                intNextRowDiffers = 0
                intSecondRowDiffers = 0
                Do While intParam <= 21
                    ' PS fills sensors 1 to NoOfSensors - 1, and each sensor moves intParam by 3,
                    ' so sensors start at slots 2, 5, 8 and so on. A sensor past that limit sets
                    ' only its first slot to "0.0" and leaves the next two slots without a value,
                    ' which is written as ''.
                    If objds.Tables(0).Rows(l)("NoOfSensors") - 1 >= intSensor Then
                        ' PS formats sensor values and limits with a leading digit
                        ' (TriState.True), so 0.4 stays 0.4 here, while its set values below use
                        ' the .4 form.
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("SensorValue" & intSensor.ToString), 1, TriState.True, TriState.False, TriState.False).ToString
                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = FormatNumber(objds.Tables(0).Rows(l + 1)("SensorValue" & intSensor.ToString), 1, TriState.True, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                        ' The third slot compares row l+2 with row l directly, not with row l+1.
                        ' Rows l and l+2 can therefore merge even when row l+1 has a different
                        ' time.
                        If l + 2 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 2)("LogDateTime").ToString Then
                            sqlParams(intParam + 2).Value = FormatNumber(objds.Tables(0).Rows(l + 2)("SensorValue" & intSensor.ToString), 1, TriState.True, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 2).Value = "0"
                            intSecondRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = "0.0"
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 2
                    intParam = intParam + 1
                Loop

                intParam = 22
                intSensor = 1

                Do While intParam <= 41
                    If objds.Tables(0).Rows(l)("NoOfSensors") - 1 >= intSensor Then
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("ParameterLowerLimit" & intSensor.ToString), 1, TriState.True, TriState.False, TriState.False).ToString
                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = FormatNumber(objds.Tables(0).Rows(l + 1)("ParameterLowerLimit" & intSensor.ToString), 1, TriState.True, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                        If l + 2 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 2)("LogDateTime").ToString Then
                            sqlParams(intParam + 2).Value = FormatNumber(objds.Tables(0).Rows(l + 2)("ParameterLowerLimit" & intSensor.ToString), 1, TriState.True, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 2).Value = "0"
                            intSecondRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = "0.0"
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 2
                    intParam = intParam + 1
                Loop
                intParam = 42
                intSensor = 1
                Do While intParam <= 61
                    If objds.Tables(0).Rows(l)("NoOfSensors") - 1 >= intSensor Then
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("ParameterUpperLimit" & intSensor.ToString).ToString, 1, TriState.True, TriState.False, TriState.False).ToString
                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = FormatNumber(objds.Tables(0).Rows(l + 1)("ParameterUpperLimit" & intSensor.ToString), 1, TriState.True, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                        If l + 2 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 2)("LogDateTime").ToString Then
                            sqlParams(intParam + 2).Value = FormatNumber(objds.Tables(0).Rows(l + 2)("ParameterUpperLimit" & intSensor.ToString), 1, TriState.True, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 2).Value = "0"
                            intSecondRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = "0.0"
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 2
                    intParam = intParam + 1
                Loop
                intParam = 62
                intSensor = 1
                Do While intParam <= 81
                    If objds.Tables(0).Rows(l)("NoOfSensors") - 1 >= intSensor Then
                        sqlParams(intParam).Value = objds.Tables(0).Rows(l)("ParameterDisplayName" & intSensor.ToString).ToString
                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = objds.Tables(0).Rows(l + 1)("ParameterDisplayName" & intSensor.ToString).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                        If l + 2 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 2)("LogDateTime").ToString Then
                            sqlParams(intParam + 2).Value = objds.Tables(0).Rows(l + 2)("ParameterDisplayName" & intSensor.ToString).ToString
                        Else
                            sqlParams(intParam + 2).Value = "0"
                            intSecondRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = String.Empty
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 2
                    intParam = intParam + 1
                Loop
                intParam = 82
                intSensor = 1
                Do While intParam <= 101
                    ' Unlike the other PS groups, the set-value group tests NoOfSensors /
                    ' NoOfParameter. With NoOfSensors 3 and NoOfParameter 3, only sensor 1's three
                    ' set-value slots, 82 to 84, are filled.
                    If objds.Tables(0).Rows(l)("NoOfSensors") / objds.Tables(0).Rows(l)("NoOfParameter") >= intSensor Then
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("Parametersetvalue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = FormatNumber(objds.Tables(0).Rows(l + 1)("Parametersetvalue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                        If l + 2 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 2)("LogDateTime").ToString Then
                            sqlParams(intParam + 2).Value = FormatNumber(objds.Tables(0).Rows(l + 2)("Parametersetvalue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 2).Value = "0"
                            intSecondRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = String.Empty
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 2
                    intParam = intParam + 1
                Loop

            ElseIf objds.Tables(0).Rows(l)("Equipmentcode") = "PHS" Then 'for PHS
                ' PHS rows are merged in fours, rows l to l+3, so sensor k takes four neighbouring
                ' slots. intNextRowDiffers, intSecondRowDiffers and intThirdRowDiffers record time
                ' mismatches at l+1, l+2 and l+3.
                intParam = 2
                intSensor = 1
                intNextRowDiffers = 0
                intSecondRowDiffers = 0
                intThirdRowDiffers = 0
                intParam = 2
                Do While intParam <= 21
                    ' PHS fills sensors 1 to NoOfSensors - 1 and steps intParam by 4, so sensors
                    ' start at slots 2, 6, 10, 14 and 18. At most five sensors fit in the twenty
                    ' slots of a group.
                    If objds.Tables(0).Rows(l)("NoOfSensors") - 1 >= intSensor Then
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("SensorValue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString

                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = FormatNumber(objds.Tables(0).Rows(l + 1)("SensorValue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                        If l + 2 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 2)("LogDateTime").ToString Then
                            sqlParams(intParam + 2).Value = FormatNumber(objds.Tables(0).Rows(l + 2)("SensorValue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 2).Value = "0"
                            intSecondRowDiffers = 1
                        End If
                        ' As in PS, each later row is compared with row l itself, so row l+3 can
                        ' merge even when l+1 or l+2 has a different time.
                        If l + 3 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 3)("LogDateTime").ToString Then
                            sqlParams(intParam + 3).Value = FormatNumber(objds.Tables(0).Rows(l + 3)("SensorValue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 3).Value = "0"
                            intThirdRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = "0"
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 3
                    intParam = intParam + 1
                Loop

                intParam = 22
                intSensor = 1
                Do While intParam <= 41
                    If objds.Tables(0).Rows(l)("NoOfSensors") - 1 >= intSensor Then
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("ParameterLowerLimit" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = FormatNumber(objds.Tables(0).Rows(l + 1)("ParameterLowerLimit" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                        If l + 2 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 2)("LogDateTime").ToString Then
                            sqlParams(intParam + 2).Value = FormatNumber(objds.Tables(0).Rows(l + 2)("ParameterLowerLimit" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 2).Value = "0"
                            intSecondRowDiffers = 1
                        End If
                        If l + 3 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 3)("LogDateTime").ToString Then
                            sqlParams(intParam + 3).Value = FormatNumber(objds.Tables(0).Rows(l + 3)("ParameterLowerLimit" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 3).Value = "0"
                            intThirdRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = "0"
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 3
                    intParam = intParam + 1
                Loop
                intParam = 42
                intSensor = 1
                Do While intParam <= 61
                    If objds.Tables(0).Rows(l)("NoOfSensors") - 1 >= intSensor Then
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("ParameterUpperLimit" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = FormatNumber(objds.Tables(0).Rows(l + 1)("ParameterUpperLimit" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                        If l + 2 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 2)("LogDateTime").ToString Then
                            sqlParams(intParam + 2).Value = FormatNumber(objds.Tables(0).Rows(l + 2)("ParameterUpperLimit" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 2).Value = "0"
                            intSecondRowDiffers = 1
                        End If
                        If l + 3 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 3)("LogDateTime").ToString Then
                            sqlParams(intParam + 3).Value = FormatNumber(objds.Tables(0).Rows(l + 3)("ParameterUpperLimit" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 3).Value = "0"
                            intThirdRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = "0"
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 3
                    intParam = intParam + 1
                Loop
                intParam = 62
                intSensor = 1
                Do While intParam <= 81
                    If objds.Tables(0).Rows(l)("NoOfSensors") - 1 >= intSensor Then
                        sqlParams(intParam).Value = objds.Tables(0).Rows(l)("ParameterDisplayName" & intSensor.ToString).ToString
                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = objds.Tables(0).Rows(l + 1)("ParameterDisplayName" & intSensor.ToString).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                        If l + 2 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 2)("LogDateTime").ToString Then
                            sqlParams(intParam + 2).Value = objds.Tables(0).Rows(l + 2)("ParameterDisplayName" & intSensor.ToString).ToString
                        Else
                            sqlParams(intParam + 2).Value = "0"
                            intSecondRowDiffers = 1
                        End If
                        If l + 3 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 3)("LogDateTime").ToString Then
                            sqlParams(intParam + 3).Value = objds.Tables(0).Rows(l + 3)("ParameterDisplayName" & intSensor.ToString).ToString
                        Else
                            sqlParams(intParam + 3).Value = "0"
                            intThirdRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = String.Empty
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 3
                    intParam = intParam + 1
                Loop
                intParam = 82
                intSensor = 1
                Do While intParam <= 101
                    ' As for PS, the set-value group tests the NoOfSensors / NoOfParameter ratio
                    ' instead of NoOfSensors - 1.
                    If objds.Tables(0).Rows(l)("NoOfSensors") / objds.Tables(0).Rows(l)("NoOfParameter") >= intSensor Then
                        sqlParams(intParam).Value = FormatNumber(objds.Tables(0).Rows(l)("Parametersetvalue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        If l + 1 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 1)("LogDateTime").ToString Then
                            sqlParams(intParam + 1).Value = FormatNumber(objds.Tables(0).Rows(l + 1)("Parametersetvalue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 1).Value = "0"
                            intNextRowDiffers = 1
                        End If
                        If l + 2 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 2)("LogDateTime").ToString Then
                            sqlParams(intParam + 2).Value = FormatNumber(objds.Tables(0).Rows(l + 2)("Parametersetvalue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 2).Value = "0"
                            intSecondRowDiffers = 1
                        End If
                        If l + 3 < objds.Tables(0).Rows.Count AndAlso objds.Tables(0).Rows(l)("LogDateTime").ToString = objds.Tables(0).Rows(l + 3)("LogDateTime").ToString Then
                            sqlParams(intParam + 3).Value = FormatNumber(objds.Tables(0).Rows(l + 3)("Parametersetvalue" & intSensor.ToString), 1, TriState.False, TriState.False, TriState.False).ToString
                        Else
                            sqlParams(intParam + 3).Value = "0"
                            intThirdRowDiffers = 1
                        End If
                    Else
                        sqlParams(intParam).Value = String.Empty
                    End If
                    intSensor = intSensor + 1
                    intParam = intParam + 3
                    intParam = intParam + 1
                Loop
            End If
            ' The review status 0 sits in a TinyInt parameter, so ReturnInsertQuery writes it as
            ' the bare literal 0 rather than ''.
            sqlParams(102).Value = 0
            sqlParams(103).Value = ""
            sqlParams(104).Value = 0
            Try
                Dim i As Integer = 0
                ' Each SourceColumn is the parameter name without its @, so @SensorValue1 becomes
                ' the column SensorValue1 in the generated INSERT. The archive log table must have
                ' columns with exactly these names.
                For i = 0 To 102
                    sqlParams(i).SourceColumn = sqlParams(i).ParameterName.Substring(1, sqlParams(i).ParameterName.Length - 1)
                Next

                ' Slot 0 holds the prefixed id, so the target is the table that ImportEquipments
                ' made or found, for example EquipmentMasterLog_1015.
                Dim strInsertQuery As String = ReturnInsertQuery(sqlParams, 102, "EquipmentMasterLog_" & sqlParams(0).Value.ToString)
                ' A failed insert is reported with the pass's first row index, counted from 0, and
                ' the loop moves on. UpdateTableQuery has already written the statement to
                ' Error.txt.
                If UpdateTableQuery(strInsertQuery, conn) = False Then
                    MsgBox("Equipment Log No" & l.ToString & " Not Uploaded")
                End If

                ' Value takes the pass's first row index, at most the row count minus one, which
                ' keeps it within the Maximum set above.
                Me.ProgressBar2.Value = l
                progressCount = dRowsTotal

            Catch ex As Exception
                Dim strError As String = ex.Message
                MsgBox(strError)
            End Try

            Try
                ' Moves l past the rows merged into this pass, and the For loop's own step then
                ' adds 1. Take four HC rows where rows 0 and 1 share a time and rows 2 and 3 do
                ' not. The pass at row 0 adds 1, so the next pass starts at row 2. There row 3
                ' differs, so intNextRowDiffers is 1, nothing is added, and the last pass starts
                ' at row 3. CI and unlisted codes add nothing.
                If (objds.Tables(0).Rows(l)("Equipmentcode") = "HC" Or objds.Tables(0).Rows(l)("Equipmentcode") = "DC") Then
                    If intNextRowDiffers = 0 Then
                        l = l + 1
                    End If
                ElseIf (objds.Tables(0).Rows(l)("Equipmentcode") = "PS") Then
                    ' When both following rows match, 2 is added; when exactly one of them
                    ' differs, 1 is added; when both differ, nothing is added. Three PS rows
                    ' sharing one time therefore become one insert, and the next pass starts at
                    ' l+3.
                    If intNextRowDiffers = 0 And intSecondRowDiffers = 0 Then
                        l = l + 2
                    ElseIf intNextRowDiffers = 0 And intSecondRowDiffers = 1 Then
                        l = l + 1
                    ElseIf intNextRowDiffers = 1 And intSecondRowDiffers = 0 Then
                        l = l + 1
                    End If
                ElseIf (objds.Tables(0).Rows(l)("Equipmentcode") = "PHS") Then
                    ' Adds 3 when rows l+1 to l+3 all match. Adds 2 when only l+3, only l+2 or
                    ' only l+1 differs. Adds 1 when l+2 and l+3 differ but l+1 matches. The other
                    ' three mismatch patterns add nothing.
                    If intNextRowDiffers = 0 And intSecondRowDiffers = 0 And intThirdRowDiffers = 0 Then
                        l = l + 3
                    ElseIf intNextRowDiffers = 0 And intSecondRowDiffers = 0 And intThirdRowDiffers = 1 Then
                        l = l + 2
                    ElseIf intNextRowDiffers = 0 And intSecondRowDiffers = 1 And intThirdRowDiffers = 0 Then
                        l = l + 2
                    ElseIf intNextRowDiffers = 0 And intSecondRowDiffers = 1 And intThirdRowDiffers = 1 Then
                        l = l + 1
                    ElseIf intNextRowDiffers = 1 And intSecondRowDiffers = 0 And intThirdRowDiffers = 0 Then
                        l = l + 2
                    End If
                End If
            Catch ex As Exception

            End Try
            ' An advance can carry l to the row count, one past the last row, and the loop then
            ' stops here.
            If l = objds.Tables(0).Rows.Count Then Exit For
        Next

        Return objds.Tables(0).Rows.Count
    End Function
    ''' <summary>
    ''' Builds literal INSERT text for table TableName from sqlp(0) through sqlp(limit), taking
    ''' column names from SourceColumn and values from Value; the parameters themselves are never
    ''' sent. DBNull becomes NULL, and any other value is quoted with its single quotes doubled. For
    ''' example, the values 1015, "12.5" and DBNull give values ('1015','12.5',NULL). The table name
    ''' is inserted without quoting.
    ''' </summary>
    Private Function ReturnInsertQuery(ByVal sqlp() As SqlParameter, ByVal limit As Integer, ByVal TableName As String)

        Dim insertSQL As String = String.Empty
        Dim strValues As String
        Dim strColName As String = String.Empty
        Dim strInsertQuery As String = String.Empty
        Try
            For u As Integer = 0 To limit
                If Not IsDBNull(sqlp(u).Value) Then
                    ' Under late binding, a value compares equal to vbNullString when it is
                    ' Nothing, an empty string or a numeric zero. Such a value becomes '' unless
                    ' its DbType is Byte, in which case its text is written bare, so a TinyInt 0
                    ' gives 0.
                    If sqlp(u).Value <> vbNullString Then
                        strValues += "'" & IIf(sqlp(u).Value.ToString = vbNullString, "", sqlp(u).Value.ToString.Replace("'", "''")) & "',"
                    Else
                        If sqlp(u).DbType = DbType.Byte Then
                            strValues += sqlp(u).Value.ToString & ","
                        Else
                            strValues += "'',"
                        End If
                    End If
                Else
                    strValues += "NULL,"
                End If
                strColName += sqlp(u).SourceColumn & ","
            Next
            ' Column names and values are appended in the same order, and the final comma of each
            ' list is cut off before the two lists are joined into the statement.
            strInsertQuery = "Insert into " & TableName & " (" & strColName.Substring(0, strColName.Length - 1) & ")"
            strInsertQuery += " values (" & strValues.Substring(0, strValues.Length - 1) & ")"
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return strInsertQuery
    End Function

    ''' <summary>
    ''' Runs a stored procedure on conn with the given parameters and no result. The command joins
    ''' myTrans only when conn is already open; a closed conn is opened further down without any
    ''' transaction attached. Errors are rethrown to the caller, which for EquipmentMasterParameters
    ''' means ImportEquipments rolls the equipment back.
    ''' </summary>
    Public Sub ExecuteNoReturnMsgSP(ByVal strStoredProc As String, ByVal sqlParams() As SqlParameter, ByVal strName As String, ByVal conn As SqlConnection)
        Dim sqlCmd As New SqlCommand(strStoredProc, conn)
        If conn.State = ConnectionState.Open Then
            ' When conn is open, the command built on the line above is replaced by a fresh one,
            ' and only this replacement gets myTrans.
            sqlCmd = New SqlCommand(strStoredProc, conn)
            sqlCmd.Transaction = myTrans
        End If

        sqlCmd.CommandType = CommandType.StoredProcedure

        Try
            Dim strParams As String = String.Empty
            For Each sparam As SqlParameter In sqlParams
                ' Each Add and its debug text share one Try. A parameter whose Value is Nothing is
                ' therefore added before the ToString call throws, and that failure is ignored.
                ' Debug.Print writes output only in builds with DEBUG defined.
                Try
                    sqlCmd.Parameters.Add(sparam)
                    strParams += "'" & sparam.Value.ToString & "',"

                    Debug.Print(strParams)
                Catch ex As Exception
                End Try
            Next
            If conn.State = ConnectionState.Closed Then conn.Open()


            sqlCmd.ExecuteNonQuery()


            Exit Sub
        Catch ex As Exception
            Throw

        Finally
            ' The command is disposed here only when conn is closed at this point.
            If conn.State = ConnectionState.Closed Then sqlCmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Works like ExecuteNoReturnMsgSP, then reads two outputs by position: the next-to-last
    ''' parameter as ReturnMessage and the last as ReturnId. Callers must therefore put the message
    ''' output and the id output at the end of sqlParams, in that order. DirectCast throws when the
    ''' message comes back as DBNull.
    ''' </summary>
    Public Sub ExecuteDataUpgradeSP(ByVal strStoredProc As String, ByVal sqlParams() As SqlParameter, ByRef ReturnMessage As String, ByRef ReturnId As Int64, ByVal strName As String, ByVal conn As SqlConnection)
        Dim sqlCmd As New SqlCommand(strStoredProc, conn)
        If conn.State = ConnectionState.Open Then
            sqlCmd = New SqlCommand(strStoredProc, conn)
            sqlCmd.Transaction = myTrans
        End If

        sqlCmd.CommandType = CommandType.StoredProcedure
        Try
            Dim strParams As String = String.Empty
            For Each sparam As SqlParameter In sqlParams
                Try
                    sqlCmd.Parameters.Add(sparam)
                    strParams += "'" & sparam.Value.ToString & "',"
                    Debug.Print(strParams)
                Catch ex As Exception
                End Try
            Next
            If conn.State = ConnectionState.Closed Then conn.Open()
            sqlCmd.ExecuteNonQuery()
            ReturnMessage = DirectCast(sqlCmd.Parameters(sqlParams.Length - 2).Value, String)
            ReturnId = Convert.ToInt64(sqlCmd.Parameters(sqlParams.Length - 1).Value)
            Exit Sub
        Catch ex As Exception
            Throw

        Finally
            If conn.State = ConnectionState.Closed Then sqlCmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Creates the archive parameter list for the equipment through
    ''' EquipmentMasterParameter_CreateList. A failure is passed on to ImportEquipments, which rolls
    ''' the equipment back. The function has no Return, so callers always get 0.
    ''' </summary>
    Private Function EquipmentMasterParameters(ByRef EquipmentMasterId As Int64, ByRef EquipmentId As String, ByVal EquipmentType As String, ByVal conn As SqlConnection) As Integer
        Dim strTempQuery As String = String.Empty
        Dim sqlParams(1) As SqlParameter
        sqlParams(0) = New SqlParameter("@EquipmentMasterId", SqlDbType.BigInt, 0)
        sqlParams(1) = New SqlParameter("@EquipmentType", SqlDbType.NVarChar, 10)
        sqlParams(0).Value = EquipmentMasterId
        sqlParams(1).Value = EquipmentType

        Try
            ExecuteNoReturnMsgSP("EquipmentMasterParameter_CreateList", sqlParams, "EquipmentMasterParameter", conn)

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Copies the source equipment audit trail, with its detail rows left-joined in, into the
    ''' archive EquipmentMasterAuditTrail under the equipment's new id. A trail with three detail
    ''' rows produces three rows and three archive entries. Failed inserts are shown and skipped,
    ''' and exceptions inside the insert Try are swallowed. It returns the source row count, or 0
    ''' through the Integer default when there are no rows.
    ''' </summary>
    Private Function EquipmentMasterAuditTrail(ByRef EquipmentMasterId As Int64, ByRef EquipmentId As String, ByVal conn As SqlConnection) As Integer
        Dim myds As New DataSet
        Dim strQuery As String = String.Empty

        strQuery = "Select *,UM.UserName," _
                   & "Case When EquipmentAuditTrailDetailID is null then EAT.EquipmentAuditTrailID else " _
                   & " (Cast(EAT.EquipmentAuditTrailID as nvarchar(50))+ Cast(EquipmentAuditTrailDetailID as nvarchar(50))) end as MID " _
                   & "   from EquipmentAuditTrail EAT left outer join EquipmentAuditTrailDetail EATD "
        strQuery += "ON EAT.EquipmentAuditTrailID=EATD.EquipmentAuditTrailID left outer join UserMaster UM on EAT.UserId=UM.UserId where EquipmentId= " & EquipmentId
        myds = GetDataSetSql(strQuery, strDBConnectionString)

        If myds.Tables(0).Rows.Count > 0 Then


            For i As Integer = 0 To myds.Tables(0).Rows.Count - 1
                ' Eight parameters per row, indexes 0 to 7, matching the limit of 7 passed to
                ' ReturnInsertQuery below.
                Dim sqlParams(7) As SqlParameter
                sqlParams(0) = New SqlParameter("@EquipmentMasterAuditTrailId", SqlDbType.BigInt, 0)
                sqlParams(0).SourceColumn = "EquipmentMasterAuditTrailId"
                sqlParams(1) = New SqlParameter("@EquipmentMasterId", SqlDbType.BigInt, 0)
                sqlParams(1).SourceColumn = "EquipmentMasterId"
                sqlParams(2) = New SqlParameter("@Parameter", SqlDbType.NVarChar, 150)
                sqlParams(2).SourceColumn = "Parameter"
                sqlParams(3) = New SqlParameter("@ParameterOldValue", SqlDbType.NVarChar, 255)
                sqlParams(3).SourceColumn = "ParameterOldValue"
                sqlParams(4) = New SqlParameter("@ParameterNewValue", SqlDbType.NVarChar, 255)
                sqlParams(4).SourceColumn = "ParameterNewValue"
                sqlParams(5) = New SqlParameter("@Comments", SqlDbType.NVarChar, 250)
                sqlParams(5).SourceColumn = "Comments"
                sqlParams(6) = New SqlParameter("@sssUserId", SqlDbType.BigInt, 0)
                ' The SourceColumn names differ from the parameter names here: @sssUserId fills
                ' the column UserId, and @LogDateTime fills AuditTrailDate.
                sqlParams(6).SourceColumn = "UserId"
                sqlParams(7) = New SqlParameter("@LogDateTime", SqlDbType.DateTime)
                sqlParams(7).SourceColumn = "AuditTrailDate"

                ' The id is the EquipmentMasterId followed by the row index in six digits, so the
                ' ids of two equipment never meet. For example, 1015 and row 12 give 1015000012.
                sqlParams(0).Value = Convert.ToInt64(EquipmentMasterId.ToString() & i.ToString("D6"))
                sqlParams(1).Value = EquipmentMasterId
                ' DBNull text fields become empty strings, which ReturnInsertQuery writes as ''
                ' rather than NULL.
                sqlParams(2).Value = IIf(IsDBNull(myds.Tables(0).Rows(i).Item("Parameter")) = True, "", myds.Tables(0).Rows(i).Item("Parameter"))
                sqlParams(3).Value = IIf(IsDBNull(myds.Tables(0).Rows(i).Item("OldValue")) = True, "", myds.Tables(0).Rows(i).Item("OldValue"))
                sqlParams(4).Value = IIf(IsDBNull(myds.Tables(0).Rows(i).Item("NewValue")) = True, "", (myds.Tables(0).Rows(i).Item("NewValue")))
                sqlParams(5).Value = IIf(IsDBNull(myds.Tables(0).Rows(i).Item("Comments")) = True, "", (myds.Tables(0).Rows(i).Item("Comments")))
                ' The source user's name is mapped to an archive UserId of the selected branch. An
                ' audit row with no joined user gives an empty name, which ReturnCurrentUserId
                ' matches against every user of the branch.
                sqlParams(6).Value = ReturnCurrentUserId(myds.Tables(0).Rows(i).Item("UserName").ToString(), Convert.ToInt32(mList.ItemData))

                ' Convert.ToDateTime throws on a NULL LogDateTime. That exception is outside the
                ' inner Try, so it leaves the function and ends the equipment import.
                sqlParams(7).Value = Convert.ToDateTime(myds.Tables(0).Rows(i)("LogDateTime")).ToString("dd-MMM-yyyy HH:mm:ss")
                Dim strInsertQuery As String = String.Empty
                Try
                    strInsertQuery = ReturnInsertQuery(sqlParams, 7, "EquipmentMasterAuditTrail")
                    If UpdateTableQuery(strInsertQuery, conn) = False Then
                        MsgBox("Equipment Master Audit Trial No" & i.ToString & " Not Uploaded")
                    End If

                Catch ex As Exception
                    Dim strError As String = ex.Message
                End Try
            Next
            Return myds.Tables(0).Rows.Count
        Else

        End If

    End Function
    ''' <summary>
    ''' Copies the source AlarmLog rows of the equipment into EquipmentMasterAlarmAuditTrail under
    ''' its new id, using the alarm code as the event. The acknowledgement user, time and comments
    ''' are filled only when AckStatus is 1, which the select makes 0 when it is NULL; otherwise
    ''' they go in as NULL. It returns the source row count.
    ''' </summary>
    Private Function AlarmAuditTrailManage(ByRef EquipmentMasterId As Int64, ByRef EquipmentId As String, ByVal conn As SqlConnection) As Integer
        Dim myds As New DataSet
        Dim strQuery As String = String.Empty
        strQuery = "Select " _
                   & "AL.AlarmLogId," _
                   & "AL.EquipmentId," _
                   & "AL.UserId," _
                   & "AL.LogDateTime," _
                   & "AL.AlarmCode," _
                   & "AL.AckDateTime," _
                   & "isnull(AL.AckStatus,0) as AckStatus, " _
                   & "AL.Comments," _
                   & "UM.UserName " _
                   & "from AlarmLog AL " _
                   & "left outer join UserMaster UM on AL.UserId=UM.UserId"

        strQuery += " where EquipmentId= " & EquipmentId

        myds = GetDataSetSql(strQuery, strDBConnectionString)
        If myds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To myds.Tables(0).Rows.Count - 1
                Dim strTempQuery As String = String.Empty
                Dim sqlParams(9) As SqlParameter
                sqlParams(0) = New SqlParameter("@EquipmentMasterId", SqlDbType.BigInt, 4)
                sqlParams(1) = New SqlParameter("@AlarmLogDateTime", SqlDbType.DateTime)
                sqlParams(2) = New SqlParameter("@AlarmEvent", SqlDbType.VarChar, 1000)
                sqlParams(3) = New SqlParameter("@AckUserId", SqlDbType.BigInt, 4)
                sqlParams(4) = New SqlParameter("@AckDatetime", SqlDbType.DateTime)
                sqlParams(5) = New SqlParameter("@AckComments", SqlDbType.VarChar, 1000)
                sqlParams(6) = New SqlParameter("@ReviewedApprovedStatus", SqlDbType.TinyInt, 0)
                sqlParams(7) = New SqlParameter("@EmailStatus", SqlDbType.TinyInt, 0)
                sqlParams(8) = New SqlParameter("@SMSStatus", SqlDbType.TinyInt, 0)
                sqlParams(9) = New SqlParameter("@AlarmInfo", SqlDbType.VarChar, 255)
                sqlParams(0).Value = EquipmentMasterId
                sqlParams(1).Value = Convert.ToDateTime(myds.Tables(0).Rows(i)("LogDateTime")).ToString("dd-MMM-yyyy HH:mm:ss")
                sqlParams(2).Value = myds.Tables(0).Rows(i)("AlarmCode")
                If myds.Tables(0).Rows(i)("AckStatus") = 1 Then
                    ' An acknowledged alarm whose UserId has no user in the source UserMaster
                    ' gives a DBNull name. Passing that to the String parameter throws outside the
                    ' inner Try, which ends the equipment import.
                    sqlParams(3).Value = ReturnCurrentUserId(myds.Tables(0).Rows(i)("UserName"), Convert.ToInt32(mList.ItemData))
                Else
                    sqlParams(3).Value = DBNull.Value
                End If
                If myds.Tables(0).Rows(i)("AckStatus") = 1 Then
                    ' Formatted only for acknowledged alarms. Convert.ToDateTime throws on a NULL
                    ' AckDatetime outside the inner Try, with the same effect as a missing user
                    ' name.
                    sqlParams(4).Value = Convert.ToDateTime(myds.Tables(0).Rows(i)("AckDatetime")).ToString("dd-MMM-yyyy HH:mm:ss")
                Else
                    sqlParams(4).Value = DBNull.Value
                End If


                sqlParams(5).Value = IIf(myds.Tables(0).Rows(i)("AckStatus") = 1, myds.Tables(0).Rows(i)("Comments"), DBNull.Value)
                ' The three TinyInt zeros are written as a bare 0 by ReturnInsertQuery's Byte
                ' rule, and the empty AlarmInfo becomes ''.
                sqlParams(6).Value = 0
                sqlParams(7).Value = 0
                sqlParams(8).Value = 0
                sqlParams(9).Value = ""
                Try
                    Dim j As Integer = 0
                    For j = 0 To 9
                        sqlParams(j).SourceColumn = sqlParams(j).ParameterName.Substring(1, sqlParams(j).ParameterName.Length - 1)

                    Next
                    strTempQuery = ReturnInsertQuery(sqlParams, 9, "EquipmentMasterAlarmAuditTrail")
                    If UpdateTableQuery(strTempQuery, conn) = False Then

                        MsgBox("Equipment Alarm Audit Trail No" & i.ToString & " Not Uploaded")
                    End If

                Catch ex As Exception
                    Dim strError As String = ex.Message
                End Try

            Next

        Else

        End If
        Return myds.Tables(0).Rows.Count
    End Function
    ''' <summary>
    ''' Copies the source SMSAuditTrail rows of the equipment by sending SMSLog_ManageTestSMS calls
    ''' through UpdateTableQuery, each as a batch whose first word is the procedure name, which SQL
    ''' Server runs without EXEC. Each call runs inside myTrans. A failed call is shown and logged
    ''' by UpdateTableQuery, and the loop goes on either way. It returns the source row count.
    ''' </summary>
    Private Function SMSLogManage(ByRef EquipmentMasterId As Int64, ByRef EquipmentId As String, ByVal Conn As SqlConnection) As Integer
        Dim myds As New DataSet
        Dim strQuery As String = String.Empty
        strQuery = "Select * from SMSAuditTrail where EquipmentId= " & EquipmentId
        myds = GetDataSetSql(strQuery, strDBConnectionString)
        If myds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To myds.Tables(0).Rows.Count - 1
                Dim strTempQuery As String = String.Empty
                Try
                    ' The arguments are the new id, the time as yyyy-MM-dd HH:mm:ss, an empty
                    ' string, the mobile number and the message with their quotes doubled, and 0.
                    strTempQuery = "SMSLog_ManageTestSMS " & (EquipmentMasterId.ToString() & ",'" & Convert.ToDateTime(myds.Tables(0).Rows(i)("LogDateTime")).ToString("yyyy-MM-dd HH:mm:ss") & "','','" & myds.Tables(0).Rows(i)("MobileNo").ToString().Replace("'", "''") & "','" & myds.Tables(0).Rows(i)("SMSMessage").ToString().Replace("'", "''") & "',0")
                    UpdateTableQuery(strTempQuery, Conn)
                Catch ex As Exception

                End Try

            Next
        Else

        End If
        Return myds.Tables(0).Rows.Count
    End Function
    ''' <summary>
    ''' Copies the source UserAuditTrail rows of one user into the archive UserMasterAuditTrail,
    ''' filed under UserMasterId. Each new row id joins the prefix and the source UserAuditTrailId
    ''' as text and converts the result to Int64, so prefix 101 and id 57 give 10157. The first
    ''' failed insert or exception returns False, and ImportUser then rolls back the whole run. An
    ''' empty trail returns True without an activity-log entry.
    ''' </summary>
    Private Function UserAuditTrailManage(ByRef UserMasterId As Int64, ByRef UserId As String, ByVal strPrefix As String, ByVal conn As SqlConnection) As Boolean
        Dim myds As New DataSet
        Dim strQuery As String = String.Empty
        ' UserId is joined without quotes, so it must be the numeric source id. ProgressBar2 then
        ' tracks this user's audit rows only.
        strQuery = "Select * from UserAuditTrail where Userid= " & UserId
        ProgressBar2.Value = 0
        myds = GetDataSetSql(strQuery, strDBConnectionString)
        Me.ProgressBar2.Maximum = myds.Tables(0).Rows.Count
        If myds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To myds.Tables(0).Rows.Count - 1
                Try

                    Dim nid As Int64 = 0
                    ' Implicit conversion of the joined text. A prefix or id that is not numeric
                    ' throws and is handled below as a failure.
                    nid = strPrefix & myds.Tables(0).Rows(i)("UserAuditTrailId").ToString()

                    Dim strTempQuery As String = String.Empty
                    strTempQuery = "insert into UserMasterAuditTrail (UserMasterAuditTrailId,UserId,LogEvent,LogDateTime) " _
                                   & " values(" & nid.ToString() & "," & UserMasterId.ToString() & ",'" _
                                   & myds.Tables(0).Rows(i)("Event").ToString().Replace("'", "''") & "','" & Convert.ToDateTime(myds.Tables(0).Rows(i)("LogDateTime")).ToString("yyyy-MM-dd HH:mm:ss") & "')"

                    ' UpdateTableQuery has already shown the error and logged the statement, so
                    ' only the failure is passed up here.
                    If UpdateTableQuery(strTempQuery, conn) = False Then Return False
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return False
                End Try
                ' ProgressBar2 takes the row index, which stays within the Maximum of the row
                ' count set above.
                ProgressBar2.Value = i
            Next
            ActivityLogEntry(" & " & myds.Tables(0).Rows.Count.ToString & " userAuditTrail data uploaded..." & vbCrLf)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Gives the next UserMasterAuditTrailId for a prefix: one more than the largest id whose text
    ''' starts with the prefix, or the prefix followed by 1 when no id matches. For prefix 101, a
    ''' largest id of 10157 gives 10158, and no match gives 1011.
    ''' </summary>
    Private Function ReturnMaxId(ByVal TableName As String, ByVal StrPrefix As String) As Int64
        Dim dt As DataTable
        Dim strQuery As String = String.Empty
        Dim intReturnId As Int64 = 0
        ' LIKE compares the id's text form, so prefix 10 also matches ids starting with 100 or
        ' 101. The prefix is joined into the SQL as it stands.
        strQuery = "SELECT (ISNULL(Max(UserMasterAuditTrailId),0)+1) as MaxId From UserMasterAuditTrail where UserMasterAuditTrailId like '" & StrPrefix & "%'"

        dt = GetDataTableSql(strQuery, strArchiveConnectionString)
        If dt.Rows.Count > 0 Then
            ' An aggregate without GROUP BY returns one row, so this loop runs once.
            For Each dr As DataRow In dt.Rows
                intReturnId = dr.Item("MaxId")
            Next
            If intReturnId = 1 Then
                intReturnId = Convert.ToInt64(StrPrefix & intReturnId.ToString)
            End If
        End If
        Return intReturnId
    End Function
    ''' <summary>
    ''' ImportEquipments sets the form's controls as it goes, and Mono's WinForms takes no calls
    ''' from other threads, so the worker hands it to the UI thread.
    ''' </summary>
    Private Sub bgWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgWorker.DoWork

        Me.Invoke(New MethodInvoker(AddressOf ImportEquipments))

    End Sub

    ''' <summary>
    ''' Sets lblStatus from any thread. Off the UI thread it calls itself again through
    ''' lblStatus.Invoke; on the UI thread it sets the text and calls Refresh. Refresh repaints at
    ''' once, which matters because the imports run on the UI thread and block normal painting until
    ''' they return.
    ''' </summary>
    Private Sub setLabelTxt(ByVal [text] As String)
        If (Me.lblStatus.InvokeRequired) Then
            Dim d As New setLabelTxtInvoker(AddressOf setLabelTxt)
            Me.lblStatus.Invoke(d, New Object() {[text]})
        Else
            Me.lblStatus.Text = [text]
            Me.lblStatus.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' A delegate with setLabelTxt's signature, so the method can be passed to Invoke.
    ''' </summary>
    Private Delegate Sub setLabelTxtInvoker(ByVal [text] As String)

    ''' <summary>
    ''' Copies the reported percentage into ProgressBar1. A value outside the bar's Minimum to
    ''' Maximum range, which ImportUser sets to the user count minus one, would make the Value
    ''' setter throw.
    ''' </summary>
    Private Sub bgWorker_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgWorker.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Starts the user import on bgWorker_User after checking that a department is chosen. For any
    ''' prefix other than 100, it also requires that VerifyDuplicateEntry finds no archive user of
    ''' the branch already under that prefix.
    ''' </summary>
    Private Sub btnImportUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportUser.Click
        Try
            If CmbDepartment.SelectedIndex <= 0 Then
                MsgBox("Please Select Department", MsgBoxStyle.Information)
                CmbDepartment.Focus()
                Exit Sub
            End If
            ' Captured here because ImportUser writes mList.ItemData into the BranchId of every
            ' user it inserts.
            mList = CType(CmbDepartment.Items(CmbDepartment.SelectedIndex), clsMyList)
            If txtDepartmentPrefix.Text <> "100" Then
                If VerifyDuplicateEntry(Convert.ToInt32(mList.ItemData)) = False Then
                    MsgBox("Select Department Data Already Uploaded!", MsgBoxStyle.Information)
                    CmbDepartment.Focus()
                    Exit Sub
                End If
            End If
            ' As for the equipment import, the buttons stay disabled until the Finally in
            ' ImportUser, so the two imports, which share myTrans and strPrefix, cannot overlap.
            cmdClose.Enabled = False
            btnImport.Enabled = False
            btnImportUser.Enabled = False
            bgWorker_User.WorkerReportsProgress = True
            bgWorker_User.RunWorkerAsync()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Me.Invoke waits until ImportUser returns on the UI thread, so DoWork, and with it the
    ''' worker, finishes only after the import.
    ''' </summary>
    Private Sub bgWorker_User_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgWorker_User.DoWork
        Me.Invoke(New MethodInvoker(AddressOf ImportUser))
    End Sub

    ''' <summary>
    ''' Same as bgWorker_ProgressChanged, but for the user worker, and subject to the same range
    ''' limit on ProgressBar1.
    ''' </summary>
    Private Sub bgWorker_User_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgWorker_User.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

    Private Sub bgWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles bgWorker.RunWorkerCompleted

    End Sub
    ''' <summary>
    ''' Adds text to txtActivityLog. The first entry sets Text, and later ones use AppendText, which
    ''' adds to the end without replacing what is there. Entries carry their own separators, either
    ''' a trailing comma and space or vbCrLf, so each caller decides the line breaks.
    ''' </summary>
    Private Sub ActivityLogEntry(ByVal str As String)
        If txtActivityLog.Text = "" Then
            txtActivityLog.Text = str
        Else
            txtActivityLog.AppendText(str)
        End If
    End Sub
    ''' <summary>
    ''' Proposes a prefix when the user picks a department. SelectionChangeCommitted fires on user
    ''' choices, not when code sets SelectedIndex. Picking index 0 leaves the prefix as it is. With
    ''' a largest archive UserId of 10115, the box shows 102.
    ''' </summary>
    Private Sub CmbDepartment_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbDepartment.SelectionChangeCommitted
        ' Not binds to the comparison before And, so the test reads: the index is not 0 and the
        ' list is not empty.
        If Not CmbDepartment.SelectedIndex = 0 And CmbDepartment.Items.Count > 0 Then
            ' ItemData is read late-bound from SelectedItem, and the Integer result fills the box
            ' as its decimal text.
            txtDepartmentPrefix.Text = ReturnDeptPrefix(CmbDepartment.SelectedItem.itemdata)
        End If
    End Sub

    Private Sub txtDepartmentPrefix_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDepartmentPrefix.TextChanged

    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub txtDepartmentSuffix_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.Click

    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    Private Sub CmbDepartment_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbDepartment.SelectedIndexChanged

    End Sub
    ''' <summary>
    ''' Runs one SQL text on conn inside myTrans and reports whether it succeeded. conn must be the
    ''' connection myTrans was begun on, because SqlClient rejects a command whose transaction does
    ''' not match the connection's pending one, and that error also lands in the Catch. On failure
    ''' the message is kept in strUpdateTableQueryError, shown, and written with the SQL to
    ''' Error.txt, and False is returned; callers decide whether to stop.
    ''' </summary>
    Public Function UpdateTableQuery(ByVal strTempQuery As String, ByVal conn As SqlConnection) As Boolean
        Try
            Dim cmd As New SqlCommand(strTempQuery, conn)
            cmd.Transaction = myTrans
            cmd.CommandType = CommandType.Text
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Return True
        Catch ex As Exception
            strUpdateTableQueryError = ex.Message : MsgBox(ex.Message)
            WriteToErrorFile(strTempQuery + vbCrLf + ex.Message)
            Return False
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same contract as UpdateTableQuery, but for a prepared parameterised command. It attaches
    ''' myTrans, runs the command and returns True, or records, shows and logs the error with the
    ''' command text and returns False. The command is disposed here in both cases, so callers must
    ''' not reuse it.
    ''' </summary>
    Private Function ExecuteInsertCommand(ByVal cmd As SqlCommand) As Boolean
        Try
            cmd.Transaction = myTrans
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            strUpdateTableQueryError = ex.Message : MsgBox(ex.Message)
            WriteToErrorFile(cmd.CommandText + vbCrLf + ex.Message)
            Return False
        Finally
            cmd.Dispose()
        End Try
    End Function
    Private Sub btnImportSMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cmbEquipment.SelectedIndex > 0 Then
        Else
            MsgBox("Please Select Equipment From List.")
        End If
    End Sub

    Private Sub ImportSMS(ByVal EquipmentId As Integer)


    End Sub

    Private Sub btnExportPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportPDF.Click
        ExportToPdf()
    End Sub
    ''' <summary>
    ''' Appends a blank line and the message to Error.txt in the program folder, the same file that
    ''' ImportUser and ImportEquipments write their per-item errors to. Any I/O error is swallowed.
    ''' </summary>
    Private Sub WriteToErrorFile(ByVal strMessage As String)
        Try
            Dim strerrorfilename As String = Application.StartupPath + "\Error.txt"
            If Not IO.File.Exists(strerrorfilename) Then
                Dim swError As StreamWriter = IO.File.CreateText(strerrorfilename)
                swError.WriteLine(vbCrLf + strMessage)
                swError.Flush()
                swError.Close()
            Else
                Dim swError As StreamWriter = IO.File.AppendText(strerrorfilename)
                swError.WriteLine(vbCrLf + strMessage)
                swError.Flush()
                swError.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
