''' <summary>
''' Starts the SQL Server stand-in of stubs/SqlServer for a test, on a free port of 127.0.0.1 with
''' a fresh data folder and the schema scripts of src/Database, and writes the Server.ini that
''' points the program at it.
''' </summary>
Public Module TestServer
    Public Const Password As String = "Stand-in#1"
    Public Const LoginName As String = "admin"
    Public Const LoginPassword As String = "upgrade"
    Private prcServer As Process
    Public Port As Integer
    Public Root As String

    Public ReadOnly Property AppFolder As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    Public ReadOnly Property RepositoryFolder As String
        Get
            Dim diFolder As New DirectoryInfo(AppFolder)
            Do Until Directory.Exists(Path.Combine(diFolder.FullName, "stubs", "SqlServer"))
                diFolder = diFolder.Parent
            Loop
            Return diFolder.FullName
        End Get
    End Property

    ''' <summary>
    ''' A fresh server: the one of the test before is stopped and its files deleted.
    ''' </summary>
    Public Sub Start()
        [Stop]()
        If Root Is Nothing Then AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() [Stop]()

        Dim tcpFree As New TcpListener(IPAddress.Loopback, 0)
        tcpFree.Start()
        Port = CType(tcpFree.LocalEndpoint, IPEndPoint).Port
        tcpFree.Stop()
        Root = Path.Combine(Path.GetTempPath(), "upgrade-tests", Guid.NewGuid().ToString("N"))
        Dim strServer As String = Path.Combine(RepositoryFolder, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServer.dll")
        Dim psiServer As New ProcessStartInfo("dotnet", """" & strServer & """ " & Port & " """ & Root & """ """ & Password & """ """ & Path.Combine(RepositoryFolder, "src", "Database") & """")
        psiServer.UseShellExecute = False
        psiServer.RedirectStandardOutput = True
        prcServer = Process.Start(psiServer)
        Dim strLine As String = prcServer.StandardOutput.ReadLine()
        If strLine Is Nothing OrElse Not strLine.Contains("listening") Then Throw New Exception("The SQL Server stand-in did not start: " & strLine)
        ' RestoreDatabase looks for the server's files under %ProgramFiles%\Microsoft SQL Server\.
        Environment.SetEnvironmentVariable("ProgramFiles", Root)
        WriteServerIni(Password)
    End Sub

    Public Sub [Stop]()
        SqlConnection.ClearAllPools()
        If prcServer IsNot Nothing AndAlso Not prcServer.HasExited Then
            prcServer.Kill()
            prcServer.WaitForExit()
            Directory.Delete(Root, True)
        End If
        prcServer = Nothing
    End Sub

    Public ReadOnly Property ServerName As String
        Get
            Return "127.0.0.1," & Port
        End Get
    End Property

    ''' <summary>
    ''' Server.ini as frmDSN writes it; the login pair is encrypted with the program's own Encrypt.
    ''' </summary>
    Public Sub WriteServerIni(ByVal strPassword As String)
        File.WriteAllLines(Path.Combine(AppFolder, "Server.ini"), {ServerName, "ICDAS2_1", "sa", strPassword,
                           clsCryptography.Encrypt(LoginName), clsCryptography.Encrypt(LoginPassword)})
    End Sub

    Public Function ConnectionString(ByVal strDatabase As String) As String
        Return "Data Source=" & ServerName & ";Initial Catalog=" & strDatabase & ";User ID=sa;Password=" & Password
    End Function

    Public Sub Execute(ByVal strDatabase As String, ByVal strSql As String, ByVal ParamArray sqlParams() As SqlParameter)
        Using conn As New SqlConnection(ConnectionString(strDatabase))
            conn.Open()
            Using cmd As New SqlCommand(strSql, conn)
                cmd.Parameters.AddRange(sqlParams)
                cmd.ExecuteNonQuery()

            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A backup of an old-version database, made from tests/Data/OldVersion.sql with the
    ''' stand-in's BACKUP DATABASE.
    ''' </summary>
    Public Function OldVersionBackup() As String
        Dim strBackup As String = Path.Combine(Root, "OldVersion.bak")
        Execute("master", "CREATE DATABASE [OldVersion]")
        Execute("OldVersion", File.ReadAllText(Path.Combine(RepositoryFolder, "tests", "Data", "OldVersion.sql")))
        Execute("master", "BACKUP DATABASE [OldVersion] TO DISK = @File", New SqlParameter("@File", strBackup))
        Return strBackup
    End Function

    ''' <summary>
    ''' The old-version database restored as the Restore Database job leaves it, and a department
    ''' in the archive.
    ''' </summary>
    Public Sub PrepareUpgrade()
        Execute("master", "RESTORE DATABASE [ICDAS2_1_Restore] FROM DISK = @File", New SqlParameter("@File", OldVersionBackup()))
        Execute("ICDAS2_1_Archive", "INSERT INTO BranchMaster (BranchName, BusinessUnitId) VALUES ('Stores', 1)")
    End Sub

    ''' <summary>
    ''' Drops a database once the pooled connections to it have gone.
    ''' </summary>
    Public Sub DropDatabase(ByVal strDatabase As String)
        SqlConnection.ClearAllPools()
        Dim dtLimit As Date = Now.AddSeconds(10)
        Do
            Try
                Execute("master", "DROP DATABASE [" & strDatabase & "]")
                Return
            Catch ex As SqlException When ex.Number = 3702 AndAlso Now < dtLimit
                Thread.Sleep(100)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' The rows of an archive query, each as its values joined with |.
    ''' </summary>
    Public Function Archive(ByVal strSql As String, ByVal ParamArray sqlParams() As SqlParameter) As List(Of String)
        Return Query("ICDAS2_1_Archive", strSql, sqlParams).Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(IsDBNull(v), "NULL", If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd HH:mm:ss"), v.ToString()))))).ToList()
    End Function

    Public Function Query(ByVal strDatabase As String, ByVal strSql As String, ByVal ParamArray sqlParams() As SqlParameter) As DataTable
        Using conn As New SqlConnection(ConnectionString(strDatabase))
            conn.Open()
            Dim dtResult As New DataTable
            Using daQuery As New SqlDataAdapter(strSql, conn)
                daQuery.SelectCommand.Parameters.AddRange(sqlParams)
                daQuery.Fill(dtResult)
            End Using
            Return dtResult
        End Using
    End Function
End Module
