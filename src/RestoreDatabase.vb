''' <summary>
''' Restores a SQL Server database, named by strRestoreDBName, from a .bak file the user picks. The
''' restore button first makes sure the database exists, creating it through createdb when
''' sys.databases has no row for it, then disables the buttons and starts Timer1. The restore itself
''' runs on a timer tick once the progress counter reaches 100. That tick ends sessions on the
''' database, reads its primary file path and the backup's file list, restores with MOVE and
''' REPLACE, and grants the machine's ASPNET account access. FlagCreate is shared between the click,
''' createdb and the tick, and decides whether a failed restore drops the database.
''' </summary>
Public Class RestoreDatabase

    ''' <summary>
    ''' Counts timer ticks from 0 up to 100. The click resets it, and the tick runs the restore when
    ''' it reaches 100.
    ''' </summary>
    Dim MyProgress As Integer
    ''' <summary>
    ''' Read only by the tick's failure path. createdb sets it and the click clears it before each
    ''' attempt.
    ''' </summary>
    Dim FlagCreate As Boolean = False

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub RestoreDatabase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = strApplicationName & " RESTORE DATABASE"
        Me.txtPath.Text = ""
        Me.ProgressBar1.Visible = True

        Try

        Catch ex As Exception

        End Try


    End Sub

    Private Sub StartStop()

    End Sub

    Private Sub cmdSelectPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectPath.Click
        Dim ofdlg As New OpenFileDialog
        With ofdlg
            .CheckFileExists = True
            .CheckPathExists = True
            .Title = "Select Database File"
            .Filter = "Database Files (*.bak) | *.bak"
            .AddExtension = True
            .Multiselect = False
            .RestoreDirectory = True
            .InitialDirectory = System.Windows.Forms.Application.StartupPath
            ' The dialog's result is not checked, so after a cancel txtPath still takes whatever
            ' FileName holds.
            .ShowDialog()
            Me.txtPath.Text = .FileName()
        End With
    End Sub

    ''' <summary>
    ''' Appends a timestamped entry to DataLog.txt in the startup folder; the writer opens in append
    ''' mode and creates the file if it is absent. Any I/O error is swallowed, so logging never
    ''' interrupts the caller.
    ''' </summary>
    Protected Sub CreateLog(ByVal strMesaage As String)
        Try
            Dim strFileName As String
            strFileName = Application.StartupPath + "\DataLog.txt"

            'Open File
            Using objSW As New IO.StreamWriter(strFileName, True)
                objSW.WriteLine(vbNewLine + "Log maintained at-- " + Date.Now.ToString + vbNewLine + strMesaage)
            End Using

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Validates the path, creates the database if it is missing, then hands off to Timer1. Nothing
    ''' is restored inside this handler.
    ''' </summary>
    Private Sub cmdRestoreDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRestoreDB.Click
        Try

            Dim objConnection As New clsConnection
            Dim cnRestoreDB As New SqlClient.SqlConnection(strMasterConnectionString)
            If txtPath.Text = "" Then
                MsgBox("PLEASE SELECT BACKUP PATH.".ToUpper(), MsgBoxStyle.Information)
                cmdSelectPath.Focus()
                Exit Sub
            End If

            ' Set again by createdb when this click creates the database, which alone a failed
            ' restore may drop.
            FlagCreate = False
            '---checking whether database has been created or not.
            Dim strCheckDB As String = "SELECT name FROM sys.databases WHERE name = '" & Replace(strRestoreDBName, "'", "''") & "'"
            ' Quotes in the name are doubled in the query text, so the name is matched as a
            ' literal. No rows means the database does not exist yet.
            Dim daCheckIfDBExists As New SqlClient.SqlDataAdapter(strCheckDB, cnRestoreDB)
            daCheckIfDBExists.SelectCommand.CommandType = CommandType.Text
            Dim dsDBExists As New DataSet
            daCheckIfDBExists.Fill(dsDBExists)

            Dim dtDBExists As DataTable = dsDBExists.Tables(0)
            Dim countDB As Integer = dtDBExists.Rows.Count
            ' Only when the database is missing: delete matching leftover files under the SQL
            ' Server program folder, then create the database.
            If countDB <= 0 Then
                Try

                    Dim spath As String = System.Environment.GetEnvironmentVariable("ProgramFiles") & "\Microsoft SQL Server\"
                    ' Searches every subfolder. An error while listing folders shows its message
                    ' and ends the click before anything is created.
                    For Each f As String In IO.Directory.GetFiles(spath, "*", IO.SearchOption.AllDirectories)
                        Dim fileName As String = IO.Path.GetFileName(f)
                        ' Matches anywhere in the upper-cased file name, compared with
                        ' strRestoreDBName as it stands. For example, a name of SHOP matches
                        ' SHOP.MDF, SHOP_LOG.LDF and SHOPOLD.MDF alike.
                        If fileName.ToUpper().Contains(strRestoreDBName) Then
                            Try
                                ' A file that cannot be deleted, for instance one held open, is
                                ' skipped silently and the search goes on.
                                System.IO.File.Delete(f)
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Exit Sub
                End Try

                ' createdb has already shown the SQL error. The click stops here with the buttons
                ' untouched and the timer off.
                If createdb() = False Then
                    MsgBox("Database restoration failed !")
                    Exit Sub
                Else
                    MsgBox("Database restoration completed !")
                    CreateLog("Database : " & strRestoreDBName & " Restoration Done.")
                End If

            End If

            ' Reached whether the database already existed or was just created. The buttons stay
            ' disabled until the tick finishes, so a second restore cannot start.
            Me.cmdSelectPath.Enabled = False
            Me.cmdClose.Enabled = False
            Me.cmdRestoreDB.Enabled = False
            Me.MyProgress = 0
            Me.Timer1.Enabled = True

        Catch ex As Exception
            ' Errors from the existence check land here, and the timer is not started.
            MsgBox(ex.Message.ToUpper(), MsgBoxStyle.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when CREATE DATABASE ran without an exception; the name is bracket-quoted
    ''' with "]" doubled. Finally closes the connection on both paths, and FlagCreate is set only on
    ''' success.
    ''' </summary>
    Private Function createdb() As Boolean
        Dim sqlConnect As New SqlClient.SqlConnection(strMasterConnectionString)
        Try
            Dim objConnection As New clsConnection

            Dim sqlCmd As SqlClient.SqlCommand
            Dim dbReader As SqlClient.SqlDataReader
            Dim strSQL As String

            '   Create the database on the instance of SQL Server. 
            sqlConnect.Open()
            strSQL = "CREATE DATABASE [" & Replace(strRestoreDBName, "]", "]]") & "]"
            sqlCmd = New SqlClient.SqlCommand(strSQL, sqlConnect)
            dbReader = sqlCmd.ExecuteReader()
            dbReader.Close()
            sqlConnect.Close()
            FlagCreate = True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        Finally
            sqlConnect.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Drops the database by its bracket-quoted name. Its only caller is the tick's failure path,
    ''' and only when FlagCreate is set.
    ''' </summary>
    Private Sub deletedb()

        Try


            Dim objConnection As New clsConnection
            Dim sqlConnect As New SqlClient.SqlConnection(strMasterConnectionString)
            Dim sqlCmd As SqlClient.SqlCommand
            Dim dbReader As SqlClient.SqlDataReader
            Dim strSQL As String

            '   Drop the database on the instance of SQL Server. 
            sqlConnect.Open()
            strSQL = "DROP DATABASE [" & Replace(strRestoreDBName, "]", "]]") & "]"
            sqlCmd = New SqlClient.SqlCommand(strSQL, sqlConnect)
            dbReader = sqlCmd.ExecuteReader()
            dbReader.Close()
            sqlConnect.Close()

        Catch ex As Exception
            ' Shown here, so that the caller still reports the failed restore and turns its
            ' buttons back on.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The bar is set before the counter rises. On tick n the bar shows n-1 and the counter becomes
    ''' n, so on the 100th tick the bar shows 99 and the restore runs, once.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim objclsConnection As New clsConnection
        Dim cnRestoreDB, cnInsertData As SqlClient.SqlConnection
        Dim strCommand As String = ""
        Dim dbReader As SqlClient.SqlDataReader
        cnRestoreDB = New SqlClient.SqlConnection(strMasterConnectionString)
        cnInsertData = New SqlClient.SqlConnection(strDBConnectionString)

        ProgressBar1.Value = Me.MyProgress
        If (MyProgress < 100) Then
            Me.MyProgress = Me.MyProgress + 1
        End If

        If (MyProgress = 100) Then
            ' Disabled before any work, so ticks delivered while the message boxes below pump
            ' messages cannot start a second restore.
            Timer1.Enabled = False
            StartStop()

            Try

                '--************KILLL THE PROCESS WHICK IS RUNNING ON DB TO BE RESTORE************
                cnRestoreDB.Open()

                ' sp_who lists each session with its spid and dbname. Every session on the target
                ' database is killed so the restore can have the database to itself.
                Dim strGetProcessDetails As String = "Exec sp_who"
                Dim daGetProcessDetails As New SqlClient.SqlDataAdapter(strGetProcessDetails, cnRestoreDB)
                daGetProcessDetails.SelectCommand.CommandType = CommandType.Text
                Dim dsGetProcessDetails As New DataSet
                daGetProcessDetails.Fill(dsGetProcessDetails)

                Dim dtGetProcessDetails As DataTable = dsGetProcessDetails.Tables(0)
                Dim countRows As Integer = dtGetProcessDetails.Rows.Count
                If (countRows > 0) Then
                    For i = 0 To dtGetProcessDetails.Rows.Count - 1
                        If (dtGetProcessDetails.Rows(i)("dbname").ToString() = strRestoreDBName) Then
                            ' The spid goes into KILL exactly as sp_who reported it, one statement
                            ' per matching session.
                            strGetProcessDetails = "Exec('Kill " & dtGetProcessDetails.Rows(i)("spid").ToString() & "')"
                            Dim cmdKillProcess As SqlClient.SqlCommand
                            Dim drKillProcess As SqlClient.SqlDataReader
                            cmdKillProcess = New SqlClient.SqlCommand(strGetProcessDetails, cnRestoreDB)
                            drKillProcess = cmdKillProcess.ExecuteReader()
                            drKillProcess.Close()
                        End If
                    Next

                    dsGetProcessDetails.Dispose()
                    dtGetProcessDetails.Dispose()

                End If

                ' The database must exist by now, since the click handler creates it when missing.
                ' Its primary file path is the target of the MOVE clauses below. With no row, Read finds
                ' nothing and reading "filename" throws.
                Dim strFileQuery As String = "select filename from master..sysdatabases where [name]='" & Replace(strRestoreDBName, "'", "''") & "'"
                Dim cmdDBFile As New SqlClient.SqlCommand(strFileQuery, cnRestoreDB)
                Dim drDBFile As SqlClient.SqlDataReader = cmdDBFile.ExecuteReader
                drDBFile.Read()

                Dim strDBMDFPath As String = drDBFile("filename").ToString()
                drDBFile.Close()

                ' FILELISTONLY returns one row per file in the backup, with its LogicalName and
                ' Type. Each row becomes a MOVE clause, so the files are restored beside the
                ' existing database file instead of at the paths stored in the backup.
                strFileQuery = "RESTORE FILELISTONLY FROM DISK = '" & Replace(txtPath.Text, "'", "''") & "'"
                Dim daFileList As New SqlClient.SqlDataAdapter(strFileQuery, cnRestoreDB)
                daFileList.SelectCommand.CommandType = CommandType.Text
                Dim dsFileList As New DataSet
                daFileList.Fill(dsFileList)

                Dim dtFileList As DataTable = dsFileList.Tables(0)
                Dim intFileCount As Integer = dtFileList.Rows.Count

                If intFileCount > 0 Then
                    Dim blnDataMoved As Boolean = False
                    For i = 0 To dtFileList.Rows.Count - 1
                        ' Every MOVE after the first is preceded by a comma.
                        If strCommand <> "" Then strCommand = strCommand & ","
                        ' Any row whose Type is not D takes the log branch, so every such file is
                        ' sent to the same _log.ldf path.
                        If UCase(dtFileList.Rows(i)("Type").ToString()) = "D" Then
                            ' The first data file takes the existing database's path, any further
                            ' one that path with its row number, e.g. "C:\Data\Shop_2.ndf".
                            strCommand = strCommand & " MOVE '" & Replace(dtFileList.Rows(i)("LogicalName").ToString(), "'", "''") & "' TO '" & Replace(If(blnDataMoved, strDBMDFPath.Substring(0, strDBMDFPath.Length - 4) & "_" & i & ".ndf", strDBMDFPath), "'", "''") & "'"
                            blnDataMoved = True
                        Else
                            ' The log path is the data path minus its last four characters plus
                            ' "_log.ldf", e.g. "C:\Data\Shop.mdf" becomes "C:\Data\Shop_log.ldf".
                            strCommand = strCommand & " MOVE '" & Replace(dtFileList.Rows(i)("LogicalName").ToString(), "'", "''") & "' TO '" & Replace(strDBMDFPath.Substring(0, strDBMDFPath.Length - 4), "'", "''") & "_log.ldf'"

                        End If

                    Next
                End If

                ' REPLACE lets the restore overwrite the existing database, including one just
                ' created empty by the click.
                Dim strDBCommand As String = "RESTORE DATABASE [" & Replace(strRestoreDBName, "]", "]]") & "] FROM DISK = '" & Replace(txtPath.Text, "'", "''") & "' WITH " & strCommand & " ,REPLACE"
                Dim cmdDB As New SqlClient.SqlCommand(strDBCommand, cnRestoreDB)
                ' CommandTimeout is in seconds, so the client waits up to 5000 seconds for the
                ' restore.
                cmdDB.CommandTimeout = 5000
                dbReader = cmdDB.ExecuteReader()
                dbReader.Close()
                ' Runs after the restore and while cnRestoreDB is still open. It opens its own
                ' connections, one of them on strDBConnectionString, which needs the restored
                ' database.
                GrantASPLOGIN()
                cnRestoreDB.Close()
                MsgBox("DATABASE HAS BEEN SUCCESSFULLY RESOTORED.")

                ProgressBar1.Visible = False
                ' Code after the Try still runs once Close returns, so the buttons below are
                ' re-enabled on this path too.
                Me.Close()
            Catch ex As Exception
                ' Error number 5 is treated as finished: access is granted and the form closes
                ' without dropping the database. Any other error drops the database if this
                ' restore created it, never one that was there before.
                If (Err.Number = 5) Then

                    GrantASPLOGIN()

                    Me.Close()
                Else

                    ' deletedb shows its own error, so the buttons below come back either way.
                    If FlagCreate Then deletedb()
                    ' The buttons re-enabled below allow a retry; the next click resets the
                    ' counter and FlagCreate.
                    MsgBox(Err.Number & " " & ex.Message & " DATABASE RESTORE FAILED. PLEASE TRY AGAIN".ToUpper(), MsgBoxStyle.Information)
                End If
                cnRestoreDB.Close()
                ProgressBar1.Visible = False
            End Try

            ' Reached after success, error number 5 and any other failure alike.
            Me.cmdSelectPath.Enabled = True
            Me.cmdClose.Enabled = True
            Me.cmdRestoreDB.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Adds the local ASPNET Windows account as a server login on master, then as a user and
    ''' db_owner member in the database behind strDBConnectionString. The first call that throws
    ''' skips every later one, and the error is swallowed.
    ''' </summary>
    Private Sub GrantASPLOGIN()
        Try
            Dim cnBackupDatabase As New SqlClient.SqlConnection(strMasterConnectionString)
            Dim cnbackupdatabasedata As New SqlClient.SqlConnection(strDBConnectionString)
            cnBackupDatabase.Open()
            ' The account is the machine name, a backslash and ASPNET. For example, on a machine
            ' named WEB01 the login is WEB01\ASPNET.
            Dim strGrantLogin As String = "execute sp_grantlogin '" & Environment.MachineName & "\ASPNET' "
            Dim cmd As New SqlClient.SqlCommand(strGrantLogin, cnBackupDatabase)
            cmd.ExecuteNonQuery()

            If cnbackupdatabasedata.State = ConnectionState.Closed Then
                cnbackupdatabasedata.Open()
            End If
            strGrantLogin = "execute sp_grantdbaccess '" & Environment.MachineName & "\ASPNET' "
            cmd = New SqlClient.SqlCommand(strGrantLogin, cnbackupdatabasedata)
            cmd.ExecuteNonQuery()

            ' Needs the database user added by sp_grantdbaccess just above; db_owner gives the
            ' account full rights inside the restored database.
            strGrantLogin = "execute sp_addrolemember 'db_owner', '" & Environment.MachineName & "\ASPNET' "
            cmd = New SqlClient.SqlCommand(strGrantLogin, cnbackupdatabasedata)
            cmd.ExecuteNonQuery()

            cnBackupDatabase.Close()
            cnbackupdatabasedata.Close()

        Catch ex As Exception
        End Try
    End Sub

End Class
