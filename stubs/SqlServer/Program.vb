' Stand-in for SQL Server, which is not to be had here. It listens for TDS (the protocol of
' System.Data.SqlClient) on 127.0.0.1 and keeps each database as one SQLite file, <name>.mdf, in
' the folder "Microsoft SQL Server" under its root folder. It carries out the T-SQL the program and
' its schema scripts send, with SQL Server's meaning, and no more.
'
' Usage: SqlServer <port> <root folder> <sa password> [<scripts folder>]
' Each <database>.sql in the scripts folder makes that database when it does not exist yet.

Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("Usage: SqlServer <port> <root folder> <sa password> [<scripts folder>]")
            Return 2
        End If
        Dim srv As New ServerState(args(1), args(2))
        If args.Length > 3 Then srv.LoadScripts(args(3))
        Dim tcpListener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        tcpListener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & args(0) & ", data in " & srv.DataFolder)
        Do
            Dim tcpClient As TcpClient = tcpListener.AcceptTcpClient()
            tcpClient.NoDelay = True
            Dim ses As New Session(srv, tcpClient)
            Dim thrSession As New Thread(AddressOf ses.Run)
            thrSession.IsBackground = True
            thrSession.Start()
        Loop
    End Function
End Module

''' <summary>
''' What the sessions share: the database files and the list of sessions.
''' </summary>
Public Class ServerState
    Public ReadOnly DataFolder As String
    Public ReadOnly Password As String
    Private ReadOnly dicSessions As New Dictionary(Of Integer, Session)
    Private intNextSpid As Integer = 51
    Private ReadOnly objLock As New Object

    Public Sub New(ByVal strRoot As String, ByVal strPassword As String)
        DataFolder = Path.Combine(Path.GetFullPath(strRoot), "Microsoft SQL Server")
        Directory.CreateDirectory(DataFolder)
        Password = strPassword
    End Sub

    ''' <summary>
    ''' master first, then one entry a .mdf file: name and file.
    ''' </summary>
    Public Function DatabaseFiles() As List(Of KeyValuePair(Of String, String))
        Dim lstFiles As New List(Of KeyValuePair(Of String, String)) From {New KeyValuePair(Of String, String)("master", Path.Combine(DataFolder, "master.mdf"))}
        For Each strFile As String In Directory.GetFiles(DataFolder, "*.mdf").OrderBy(Function(f) f)
            Dim strName As String = Path.GetFileNameWithoutExtension(strFile)
            If Not strName.Equals("master", StringComparison.OrdinalIgnoreCase) Then lstFiles.Add(New KeyValuePair(Of String, String)(strName, strFile))
        Next
        Return lstFiles
    End Function

    ''' <summary>
    ''' The name as the server holds it, or Nothing when there is no such database.
    ''' </summary>
    Public Function RealName(ByVal strName As String) As String
        Return DatabaseFiles().Where(Function(kvp) kvp.Key.Equals(strName, StringComparison.OrdinalIgnoreCase)).Select(Function(kvp) kvp.Key).FirstOrDefault()
    End Function

    Public Function DatabasePath(ByVal strName As String) As String
        Return DatabaseFiles().Where(Function(kvp) kvp.Key.Equals(strName, StringComparison.OrdinalIgnoreCase)).Select(Function(kvp) kvp.Value).DefaultIfEmpty(Path.Combine(DataFolder, strName & ".mdf")).First()
    End Function

    Public Shared Function OpenConnection(ByVal strFile As String) As SqliteConnection
        Dim csb As New SqliteConnectionStringBuilder With {.DataSource = strFile, .Pooling = False}
        Dim conn As New SqliteConnection(csb.ToString())
        conn.Open()
        SqlFunctions.Register(conn)
        Using cmd As SqliteCommand = conn.CreateCommand()
            ' A writer held up by another connection's lock waits at most 30 seconds before it
            ' fails, whereas SQL Server by default waits for a lock with no time limit.
            cmd.CommandText = "PRAGMA busy_timeout = 30000;" & If(strFile = ":memory:", "", " PRAGMA journal_mode = WAL;")
            cmd.ExecuteNonQuery()
        End Using
        Return conn
    End Function

    Private Shared Sub Execute(ByVal conn As SqliteConnection, ByVal strSql As String, ByVal ParamArray objValues() As Object)
        Using cmd As SqliteCommand = conn.CreateCommand()
            cmd.CommandText = strSql
            For k As Integer = 0 To objValues.Length - 1
                cmd.Parameters.AddWithValue("@p" & k, objValues(k))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub DeleteFiles(ByVal strFile As String)
        For Each strPart As String In {strFile, strFile & "-wal", strFile & "-shm"}
            If File.Exists(strPart) Then File.Delete(strPart)
        Next
    End Sub

    ''' <summary>
    ''' A backup or restore path as the program writes it, with backslashes.
    ''' </summary>
    Public Shared Function LocalPath(ByVal strFile As String) As String
        If File.Exists(strFile) Then Return strFile
        Return strFile.Replace("\"c, "/"c)
    End Function

    Private Sub CheckNotInUse(ByVal strName As String, ByVal sesBy As Session, ByVal intNumber As Integer, ByVal strMessage As String)
        If Sessions().Any(Function(s) s IsNot sesBy AndAlso s.DatabaseName.Equals(strName, StringComparison.OrdinalIgnoreCase)) Then
            Throw New TSqlException(intNumber, strMessage)
        End If
    End Sub

    Public Sub CreateDatabase(ByVal strName As String)
        SyncLock objLock
            If RealName(strName) IsNot Nothing Then Throw New TSqlException(1801, "Database '" & strName & "' already exists. Choose a different database name.")
            Using conn As SqliteConnection = OpenConnection(Path.Combine(DataFolder, strName & ".mdf"))
                Execute(conn, "CREATE TABLE __tsql_objects (name TEXT COLLATE NOCASE PRIMARY KEY, kind TEXT, definition TEXT)")
                Execute(conn, "INSERT INTO __tsql_objects VALUES ('__database', 'M', @p0)", strName)
            End Using
        End SyncLock
    End Sub

    Public Sub DropDatabase(ByVal strName As String, ByVal sesBy As Session)
        SyncLock objLock
            Dim strReal As String = RealName(strName)
            ' Dropping master gives the "does not exist" error here, whereas SQL Server refuses it
            ' because it is a system database.
            If strReal Is Nothing OrElse strReal = "master" Then Throw New TSqlException(3701, "Cannot drop the database '" & strName & "', because it does not exist or you do not have permission.")
            CheckNotInUse(strReal, sesBy, 3702, "Cannot drop database """ & strReal & """ because it is currently in use.")
            DeleteFiles(DatabasePath(strReal))
        End SyncLock
    End Sub

    Public Sub Backup(ByVal strName As String, ByVal strFile As String)
        Dim strReal As String = RealName(strName)
        ' Backing up master gives error 911 here, whereas SQL Server can back up master.
        If strReal Is Nothing OrElse strReal = "master" Then Throw New TSqlException(911, "Database '" & strName & "' does not exist. Make sure that the name is entered correctly.")
        strFile = LocalPath(strFile)
        ' An existing backup file is deleted and written anew, whereas SQL Server's BACKUP
        ' DATABASE by default (NOINIT) appends a new backup set to the media already in the file.
        If File.Exists(strFile) Then File.Delete(strFile)
        Using conn As SqliteConnection = OpenConnection(DatabasePath(strReal))
            Execute(conn, "VACUUM INTO @p0", strFile)
        End Using
        Using conn As SqliteConnection = OpenConnection(strFile)
            Execute(conn, "INSERT OR REPLACE INTO __tsql_objects VALUES ('__database', 'M', @p0)", strReal)
            Execute(conn, "PRAGMA journal_mode = DELETE")
        End Using
    End Sub

    ''' <summary>
    ''' The database a backup file holds, or an error when it is none of this server's backups.
    ''' </summary>
    Public Function BackupName(ByVal strFile As String) As String
        strFile = LocalPath(strFile)
        If Not File.Exists(strFile) Then Throw New TSqlException(3201, "Cannot open backup device '" & strFile & "'. Operating system error 2(The system cannot find the file specified.).")
        Try
            Using conn As SqliteConnection = OpenConnection(strFile)
                Using cmd As SqliteCommand = conn.CreateCommand()
                    cmd.CommandText = "SELECT definition FROM __tsql_objects WHERE name = '__database'"
                    Return CStr(cmd.ExecuteScalar())
                End Using
            End Using
        Catch ex As SqliteException
            Throw New TSqlException(3241, "The media family on device '" & strFile & "' is incorrectly formed. SQL Server cannot process this media family.")
        End Try
    End Function

    Public Sub Restore(ByVal strName As String, ByVal strFile As String, ByVal sesBy As Session, ByVal blnReplace As Boolean)
        SyncLock objLock
            Dim strFrom As String = BackupName(strFile)
            Dim strReal As String = RealName(strName)
            If strReal = "master" Then Throw New TSqlException(3108, "To restore the master database, the server must be running in single-user mode.")
            If strReal IsNot Nothing AndAlso Not blnReplace AndAlso Not strReal.Equals(strFrom, StringComparison.OrdinalIgnoreCase) Then
                Throw New TSqlException(3154, "The backup set holds a backup of a database other than the existing '" & strReal & "' database.")
            End If
            If strReal IsNot Nothing Then CheckNotInUse(strReal, sesBy, 3101, "Exclusive access could not be obtained because the database is in use.")
            Dim strTarget As String = DatabasePath(If(strReal, strName))
            DeleteFiles(strTarget)
            File.Copy(LocalPath(strFile), strTarget)
            OpenConnection(strTarget).Dispose()
        End SyncLock
    End Sub

    Public Function Register(ByVal ses As Session) As Integer
        SyncLock objLock
            Dim intSpid As Integer = intNextSpid
            intNextSpid += 1
            dicSessions(intSpid) = ses
            Return intSpid
        End SyncLock
    End Function

    Public Sub Unregister(ByVal intSpid As Integer)
        SyncLock objLock
            dicSessions.Remove(intSpid)
        End SyncLock
    End Sub

    Public Function Sessions() As List(Of Session)
        SyncLock objLock
            Return dicSessions.Values.ToList()
        End SyncLock
    End Function

    ''' <summary>
    ''' Ends the session: its connection is closed and its open transaction rolled back.
    ''' </summary>
    Public Sub Kill(ByVal intSpid As Integer, ByVal sesBy As Session)
        If intSpid = sesBy.Spid Then Throw New TSqlException(6104, "Cannot use KILL to kill your own process.")
        Dim sesKill As Session = Sessions().FirstOrDefault(Function(s) s.Spid = intSpid)
        If sesKill Is Nothing Then Throw New TSqlException(6106, "Process ID " & intSpid & " is not an active process ID.")
        sesKill.Disconnect()
        Dim dtLimit As DateTime = DateTime.Now.AddSeconds(10)
        Do While Sessions().Contains(sesKill) AndAlso DateTime.Now < dtLimit
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' Makes each database that a script names and that is not there yet, and runs the script in it
    ''' batch by batch (GO between batches).
    ''' </summary>
    Public Sub LoadScripts(ByVal strFolder As String)
        For Each strScript As String In Directory.GetFiles(strFolder, "*.sql").OrderBy(Function(f) f)
            Dim strName As String = Path.GetFileNameWithoutExtension(strScript)
            If RealName(strName) IsNot Nothing Then Continue For
            CreateDatabase(strName)
            Dim ses As New Session(Me, Nothing)
            ses.UseDatabase(strName)
            Dim sbBatch As New StringBuilder
            For Each strLine As String In File.ReadAllLines(strScript).Concat({"GO"})
                If strLine.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                    If sbBatch.ToString().Trim() <> "" Then ses.RunScriptBatch(sbBatch.ToString())
                    sbBatch.Clear()
                Else
                    sbBatch.AppendLine(strLine)
                End If
            Next
            ses.Close()
        Next
    End Sub
End Class
