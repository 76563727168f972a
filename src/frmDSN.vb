' Sets up this program's SQL Server connection. On load it uses WMI to set the SQL Browser service
' and the ITHERM named-instance service to start automatically, starts either one if it is stopped
' or paused, and waits while it is start-pending. It then lists this machine's ITHERM instances
' and, when it finds one, runs the restore handler at once. OK checks the four fields, writes them
' to Server.ini in the program folder and calls ConnectDatbase, restarting the application on
' success.
Imports System.IO
Imports System.ServiceProcess
Imports System.Management
Imports System.Threading
Imports System.Data.SqlClient

Public Class frmDSN
    Inherits System.Windows.Forms.Form

    Dim server As String

    Private Declare Function SQLConfigDataSource Lib "ODBCCP32.DLL" (ByVal hwndParent As Integer, ByVal fRequest As Integer, ByVal lpszDriver As String, ByVal lpszAttributes As String) As Integer

    Const ODBC_ADD_DSN As Short = 1   ' Add data source
    Const ODBC_CONFIG_DSN As Short = 2   ' Configure (edit) data source
    Const ODBC_REMOVE_DSN As Short = 3   ' Remove data source
    Const vbAPINull As Integer = 0     ' NULL Pointer

    ''' <summary>
    ''' The shared enumerator and its result table; a new, empty table is what lets GetSQlServerName
    ''' run the network enumeration.
    ''' </summary>
    Private servers As System.Data.Sql.SqlDataSourceEnumerator
    Private tableServers As System.Data.DataTable

    Private Sub frmDSN_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        btnOk.Enabled = True
        txtDBName.Text = strDatabaseName

        Dim objP As ManagementObject
        Dim objPath As ManagementPath
        Dim objParams() As Object
        Dim strObjPath As String
        Dim strSrvName As String
        Dim objController As ServiceController
        Dim objController1 As ServiceController
        Dim strCmd As String
        Dim strMode As String
        Dim servStatus As Boolean

        Try
            Dim strServiceName As String = "SQLBrowser"
            objController = New ServiceController(strServiceName)

            ' WMI object path for the service; ChangeStartMode takes one argument, the start mode
            ' name, passed here as a one-element array.
            strObjPath = "Win32_Service.Name='" & strServiceName & "'"
            objPath = New ManagementPath(strObjPath)
            objP = New ManagementObject(objPath)
            objParams = New Object(0) {}
            strMode = "Automatic"
            objParams(0) = strMode
            'change start mode
            objP.InvokeMethod("ChangeStartMode", objParams)
            If objController.Status = ServiceControllerStatus.Stopped Or objController.Status = ServiceControllerStatus.Paused Then
                objController.Start()
                ' This waits until the service reaches StartPending, at most five seconds: a
                ' service that is already Running by then times out into the Catch. The loop
                ' below then waits for it to leave that state.
                objController.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.StartPending, TimeSpan.FromSeconds(5))
            End If
            ' Loop while the service is starting.
            servStatus = True
            ' A new controller is polled with Refresh on every pass, so the loop ends only once
            ' the service reports a status other than StartPending.
            objController1 = New ServiceController(strServiceName)
            Do While servStatus
                objController1.Refresh()
                If objController1.Status <> ServiceControllerStatus.StartPending Then
                    servStatus = False
                End If
            Loop
        Catch ex As Exception
            Exit Try
        End Try

        Try
            ' Same steps as above for the ITHERM named instance.
            Dim strServiceName As String = "MSSQL$ITHERM"
            objController = New ServiceController(strServiceName)

            strObjPath = "Win32_Service.Name='" & strServiceName & "'"
            objPath = New ManagementPath(strObjPath)
            objP = New ManagementObject(objPath)
            objParams = New Object(0) {}
            strMode = "Automatic"
            objParams(0) = strMode
            'change start mode
            objP.InvokeMethod("ChangeStartMode", objParams)
            If objController.Status = ServiceControllerStatus.Stopped Or objController.Status = ServiceControllerStatus.Paused Then
                objController.Start()
                ' As above, at most five seconds.
                objController.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.StartPending, TimeSpan.FromSeconds(5))
            End If
            ' Loop while the service is starting.
            servStatus = True
            ' The UI thread sleeps a fixed five seconds whenever this point is reached, before
            ' polling starts.
            System.Threading.Thread.Sleep(5000)
            objController1 = New ServiceController(strServiceName)
            Do While servStatus
                objController1.Refresh()
                If objController1.Status <> ServiceControllerStatus.StartPending Then
                    servStatus = False
                End If
            Loop
        Catch ex As Exception
            Exit Try
        End Try

        cmbServerName.Items.Clear()
        servers = System.Data.Sql.SqlDataSourceEnumerator.Instance
        tableServers = New System.Data.DataTable

        ' An enumeration failure leaves the list empty, so nothing is selected and no restore
        ' runs.
        Try
            GetSQlServerName()
        Catch ex As Exception
            Exit Try
        End Try

        ' GetSQlServerName adds only ITHERM instances, so any entry passes this check, and the
        ' restore then runs with Nothing as sender and event args.
        If cmbServerName.Items.Count > 0 Then
            cmbServerName.SelectedIndex = 0

            If cmbServerName.Text.ToUpper.Contains("ITHERM") Then
                btnRestore_Click(Nothing, Nothing)
            End If
        End If
        cmbServerName.Focus()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        'Declaration of variables as Dim
        Dim strFileName As String
        Dim sw As StreamWriter

        ' Any runtime error jumps to ErrQuit, which re-enables the button and shows the error
        ' number and description.
        On Error GoTo ErrQuit
        btnOk.Enabled = False

        ' Fields are checked in this order, and the first one that is blank, or spaces only after
        ' Trim, stops the save.
        If Trim(cmbServerName.Text) = "" Then
            MsgBox("SERVER NAME CAN NOT BE BLANK.", MsgBoxStyle.Information, strApplicationName)
            btnOk.Enabled = True
            Exit Sub
        End If
        If Trim(txtDBName.Text) = "" Then
            MsgBox("DATABASE NAME CAN NOT BE BLANK.", MsgBoxStyle.Information, strApplicationName)
            btnOk.Enabled = True
            Exit Sub
        End If
        If Trim(txtUserName.Text) = "" Then
            MsgBox("USER NAME CAN NOT BE BLANK.", MsgBoxStyle.Information, strApplicationName)
            btnOk.Enabled = True
            Exit Sub
        End If
        If Trim(txtPwd.Text) = "" Then
            MsgBox("PASSWORD CAN NOT BE BLANK.", MsgBoxStyle.Information, strApplicationName)
            btnOk.Enabled = True
            Exit Sub
        End If

        ' CreateText overwrites any existing file. The six lines are server, database, user and
        ' password, then two fixed strings, in that order.
        strFileName = Application.StartupPath & "\Server.ini"
        sw = File.CreateText(strFileName)
        sw.WriteLine(Trim(cmbServerName.Text))
        sw.WriteLine(Trim(txtDBName.Text))
        sw.WriteLine(Trim(txtUserName.Text))
        sw.WriteLine(Trim(txtPwd.Text))
        sw.WriteLine("DVFUz+31bkU=")
        sw.WriteLine("BEAdy5S5aS/tU7xpwgPWPg==")
        sw.Close()

        ' On True the application restarts. Otherwise a message is shown, and the file just
        ' written stays in place.
        If ConnectDatbase(Nothing) = True Then
            Application.Restart()
        Else
            MsgBox("CAN NOT CONNECT TO DATABASE".ToUpper, MsgBoxStyle.Information)
        End If
        btnOk.Enabled = True
        ' Keeps the normal path from falling through into ErrQuit.
        Exit Sub
ErrQuit:
        btnOk.Enabled = True
        MsgBox(Err.Number & " " & Err.Description, MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' First-run restore of the working database from the backup of the same name in the program
    ''' folder, through master with the server, user and password the form holds. Nothing is done
    ''' when the database is already on the server.
    ''' </summary>
    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click
        Dim csbMaster As New SqlConnectionStringBuilder
        csbMaster.DataSource = Trim(cmbServerName.Text)
        csbMaster.InitialCatalog = "master"
        csbMaster.UserID = Trim(txtUserName.Text)
        csbMaster.Password = Trim(txtPwd.Text)
        Try
            Using cnMaster As New SqlConnection(csbMaster.ConnectionString)
                cnMaster.Open()
                ' ExecuteScalar returns Nothing when no row matches, so the restore runs only when
                ' the database is absent.
                Dim cmdRestore As New SqlCommand("SELECT name FROM sys.databases WHERE name = @DatabaseName", cnMaster)
                cmdRestore.Parameters.AddWithValue("@DatabaseName", strDatabaseName)
                If cmdRestore.ExecuteScalar() Is Nothing Then
                    ' A database name cannot be a command parameter, so it is bracket-quoted with
                    ' any ] doubled, e.g. a]b becomes [a]]b]. The backup path is passed as a
                    ' parameter.
                    cmdRestore = New SqlCommand("RESTORE DATABASE [" & Replace(strDatabaseName, "]", "]]") & "] FROM DISK = @BackupFile", cnMaster)
                    cmdRestore.Parameters.AddWithValue("@BackupFile", Application.StartupPath & "\" & strDbBackupName & ".bak")
                    ' CommandTimeout is in seconds: 5000 allows about 83 minutes for the restore.
                    cmdRestore.CommandTimeout = 5000
                    cmdRestore.ExecuteNonQuery()
                    MsgBox("DATABASE HAS BEEN SUCCESSFULLY RESOTORED.", MsgBoxStyle.Information)
                End If
            End Using
        Catch ex As Exception
            ' Login, file or restore errors are shown in upper case and go no further.
            MsgBox(ex.Message.ToUpper(), MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Application.Exit()
        Me.Close()
    End Sub

    ''' <summary>
    ''' XORs each character of the input with the character at the same position of
    ''' strEnCryptionKey, giving a string of the same length. For example, A (65) XOR B (66) gives
    ''' Chr(3). Applying it twice with the same key gives back the input. Where the key is shorter
    ''' than the text, Mid returns an empty string and Asc raises an error.
    ''' </summary>
    Function EnCryption(ByVal strClearText)
        Dim i As Object
        EnCryption = ""
        For i = 1 To Len(strClearText)
            EnCryption = EnCryption & Chr(Asc(Mid(strEnCryptionKey, i, 1)) Xor Asc(Mid(strClearText, i, 1)))
        Next i
    End Function

    ''' <summary>
    ''' (96 - 35 + 1) * 3 + 35 = 221, so each pass appends Chr(221), and the result is iKeyLength
    ''' copies of that character. With a length below 1 the loop does not run and the result is
    ''' Nothing.
    ''' </summary>
    Function GenKey(ByVal iKeyLength)
        Dim i As Object
        Dim iStart
        Dim iEnd
        Dim iKeyChar
        iStart = 35
        iEnd = 96 'not 122 because of char function

        For i = 1 To iKeyLength
            GenKey = GenKey & Chr(Int((iEnd - iStart + 1) * 3 + iStart)) & ""
        Next i
    End Function

    ''' <summary>
    ''' Enumerates only when the table is empty. It keeps rows whose ServerName contains this
    ''' machine's name (a case-sensitive match) and whose InstanceName is non-empty and contains
    ''' ITHERM in any case. For example, server PC1 with instance iTherm is added as PC1\iTherm,
    ''' while default instances are skipped.
    ''' </summary>
    Private Sub GetSQlServerName()
        Dim dtRow As DataRow

        If tableServers.Rows.Count = 0 Then
            tableServers = servers.GetDataSources()

            Dim objListItems As New List(Of String)

            For Each dtRow In tableServers.Rows
                If dtRow.Item("ServerName").ToString.Contains(Environment.MachineName) Then
                    If String.IsNullOrEmpty(dtRow("InstanceName").ToString) Then
                    Else
                        If dtRow("InstanceName").ToString.ToUpper.Contains("ITHERM") Then
                            cmbServerName.Items.Add(dtRow("ServerName") & "\" & dtRow("InstanceName"))
                        End If
                    End If
                End If
            Next
        End If
    End Sub
End Class
