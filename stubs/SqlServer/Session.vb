' Part of the SQL Server stand-in: one client connection, from its login to its end, and the
' statements it sends.

''' <summary>
''' An argument of a procedure call: by name or by position, and the variable an OUTPUT argument
''' goes back to.
''' </summary>
Public Class ProcArgument
    Public Name As String
    Public Value As Object
    Public IsDefault As Boolean
    Public OutputTo As String
End Class

''' <summary>
''' A procedure or function of a database, read from its CREATE text.
''' </summary>
Public Class Routine
    Public Name As String
    Public ReadOnly Parameters As New List(Of RoutineParameter)
    Public Body As List(Of Token)
End Class

Public Class RoutineParameter
    Public Name As String
    Public TypeName As String
    Public DefaultValue As List(Of Token)
    Public IsOutput As Boolean
End Class

Public Class Session
    Implements ITranslateContext

    Private ReadOnly srv As ServerState
    Private ReadOnly tcpClient As TcpClient
    Private nsStream As NetworkStream
    Public Spid As Integer
    Public HostName As String = ""
    Private strDatabase As String = "master"
    Private strLoginDatabase As String = "master"
    Private conn As SqliteConnection
    Private ReadOnly setAttached As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private blnInTransaction As Boolean
    Private lngTransaction As Long
    Private intPacketSize As Integer = 4096
    Private tw As New TdsWriter
    Private dicVariables As New Dictionary(Of String, Object)

    Public Sub New(ByVal server As ServerState, ByVal client As TcpClient)
        srv = server
        tcpClient = client
        conn = ServerState.OpenConnection(":memory:")
    End Sub

    Public ReadOnly Property DatabaseName As String Implements ITranslateContext.DatabaseName
        Get
            Return strDatabase
        End Get
    End Property

    Public Sub Disconnect()
        Try
            tcpClient.Client.Shutdown(SocketShutdown.Both)
        Catch ex As Exception
        End Try
        tcpClient.Close()
    End Sub

    Public Sub Close()
        If blnInTransaction Then RunSql("ROLLBACK")
        blnInTransaction = False
        conn.Dispose()
    End Sub

#Region "Protocol"
    Public Sub Run()
        Spid = srv.Register(Me)
        Try
            nsStream = tcpClient.GetStream()
            Do
                Dim bytType, bytStatus As Byte
                Dim bytPayload() As Byte = ReadMessage(bytType, bytStatus)
                If bytPayload Is Nothing Then Exit Do
                tw = New TdsWriter
                Select Case bytType
                    Case &H12
                        Send(PreloginResponse())
                    Case &H10
                        If Not Login(bytPayload) Then
                            Send(tw.ToArray())
                            Exit Do
                        End If
                        Send(tw.ToArray())
                    Case &H1
                        If (bytStatus And &H8) <> 0 Then ResetConnection()
                        Dim rdr As New TdsReader(bytPayload)
                        rdr.SkipAllHeaders()
                        Try
                            ' An error stops the rest of the batch here, because the exception
                            ' leaves ExecuteBatch. SQL Server goes on with the next statement
                            ' after many statement-level errors, such as a duplicate key.
                            ExecuteBatch(rdr.ReadUnicode((bytPayload.Length - rdr.Position) \ 2), New Dictionary(Of String, Object), TokenDone)
                            tw.WriteDone(TokenDone, DoneFinal, 0, 0)
                        Catch ex As Exception
                            WriteFailure(ex, TokenDone)
                        End Try
                        Send(tw.ToArray())
                    Case &H3
                        If (bytStatus And &H8) <> 0 Then ResetConnection()
                        RemoteCall(bytPayload)
                        Send(tw.ToArray())
                    Case &HE
                        TransactionRequest(bytPayload)
                        Send(tw.ToArray())
                    Case &H6
                        tw.WriteDone(TokenDone, DoneAttention, 0, 0)
                        Send(tw.ToArray())
                    ' Any other message type, bulk load data (type 7) among them, ends the
                    ' connection here. SQL Server accepts bulk load.
                    Case Else
                        Exit Do
                End Select
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        Finally
            Try
                Close()
            Catch ex As Exception
            End Try
            tcpClient.Close()
            srv.Unregister(Spid)
        End Try
    End Sub

    Private Function ReadExactly(ByVal intCount As Integer) As Byte()
        Dim b(intCount - 1) As Byte
        Dim intRead As Integer = 0
        While intRead < intCount
            Dim n As Integer = nsStream.Read(b, intRead, intCount - intRead)
            If n <= 0 Then Return Nothing
            intRead += n
        End While
        Return b
    End Function

    Private Function ReadMessage(ByRef bytType As Byte, ByRef bytStatus As Byte) As Byte()
        Dim msPayload As New MemoryStream
        Dim blnFirst As Boolean = True
        Do
            Dim bytHeader() As Byte = ReadExactly(8)
            If bytHeader Is Nothing Then Return Nothing
            If blnFirst Then
                bytType = bytHeader(0)
                bytStatus = bytHeader(1)
                blnFirst = False
            End If
            Dim intLength As Integer = (CInt(bytHeader(2)) << 8) Or bytHeader(3)
            If intLength > 8 Then
                Dim bytBody() As Byte = ReadExactly(intLength - 8)
                If bytBody Is Nothing Then Return Nothing
                msPayload.Write(bytBody, 0, bytBody.Length)
            End If
            If (bytHeader(1) And &H1) <> 0 Then Exit Do
        Loop
        Return msPayload.ToArray()
    End Function

    ''' <summary>
    ''' A tabular response, in packets of the size the client asked for.
    ''' </summary>
    Private Sub Send(ByVal bytPayload() As Byte)
        Dim intOffset As Integer = 0
        Dim bytPacket As Byte = 1
        Do
            Dim intChunk As Integer = Math.Min(intPacketSize - 8, bytPayload.Length - intOffset)
            Dim blnLast As Boolean = intOffset + intChunk >= bytPayload.Length
            Dim intLength As Integer = intChunk + 8
            Dim bytHeader() As Byte = {&H4, CByte(If(blnLast, 1, 0)), CByte(intLength >> 8), CByte(intLength And &HFF), CByte((Spid >> 8) And &HFF), CByte(Spid And &HFF), bytPacket, 0}
            nsStream.Write(bytHeader, 0, 8)
            nsStream.Write(bytPayload, intOffset, intChunk)
            intOffset += intChunk
            bytPacket = CByte((bytPacket + 1) And &HFF)
            If blnLast Then Exit Do
        Loop
        nsStream.Flush()
    End Sub

    ''' <summary>
    ''' Answers PRELOGIN: version, and no encryption, so that the login comes in plain.
    ''' </summary>
    Private Function PreloginResponse() As Byte()
        Dim bytData() As Byte = {16, 0, 0, 0, 0, 0, 2, 0, 0, 0, 0, 0, 0}
        Dim lstOut As New List(Of Byte)
        Dim intOffset As Integer = 5 * 5 + 1
        Dim intOptions()() As Integer = {New Integer() {0, 6}, New Integer() {1, 1}, New Integer() {2, 1}, New Integer() {3, 4}, New Integer() {4, 1}}
        For Each intOption() As Integer In intOptions
            lstOut.AddRange({CByte(intOption(0)), CByte(intOffset >> 8), CByte(intOffset And &HFF), 0, CByte(intOption(1))})
            intOffset += intOption(1)
        Next
        lstOut.Add(&HFF)
        lstOut.AddRange(bytData)
        Return lstOut.ToArray()
    End Function

    Private Function Login(ByVal bytPayload() As Byte) As Boolean
        Dim fnText = Function(intAt As Integer) As String
                         Dim intOffset As Integer = BitConverter.ToUInt16(bytPayload, intAt)
                         Dim intChars As Integer = BitConverter.ToUInt16(bytPayload, intAt + 2)
                         Return Encoding.Unicode.GetString(bytPayload, intOffset, intChars * 2)
                     End Function
        intPacketSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(bytPayload, 8)))
        HostName = fnText(36)
        Dim strUser As String = fnText(40)
        Dim intPwdOffset As Integer = BitConverter.ToUInt16(bytPayload, 44)
        Dim bytPassword(BitConverter.ToUInt16(bytPayload, 46) * 2 - 1) As Byte
        For k As Integer = 0 To bytPassword.Length - 1
            Dim b As Integer = bytPayload(intPwdOffset + k) Xor &HA5
            bytPassword(k) = CByte(((b And &HF) << 4) Or (b >> 4))
        Next
        Dim strDatabaseAsked As String = fnText(68)
        ' Only the login sa with the server's password is accepted here, whereas SQL Server
        ' accepts any login that is defined on the server.
        If Not strUser.Equals("sa", StringComparison.OrdinalIgnoreCase) OrElse Encoding.Unicode.GetString(bytPassword) <> srv.Password Then
            tw.WriteMessage(18456, 14, "Login failed for user '" & strUser & "'.")
            tw.WriteDone(TokenDone, DoneError, 0, 0)
            Return False
        End If
        If strDatabaseAsked = "" Then strDatabaseAsked = "master"
        If srv.RealName(strDatabaseAsked) Is Nothing Then
            tw.WriteMessage(4060, 11, "Cannot open database """ & strDatabaseAsked & """ requested by the login. The login failed.")
            tw.WriteMessage(18456, 14, "Login failed for user '" & strUser & "'.")
            tw.WriteDone(TokenDone, DoneError, 0, 0)
            Return False
        End If
        UseDatabase(strDatabaseAsked)
        strLoginDatabase = strDatabase
        tw.WriteEnvChange(1, strDatabase, "master")
        tw.WriteEnvChangeBytes(7, Collation, New Byte() {})
        tw.WriteEnvChange(2, "us_english", "")
        tw.WriteWithLength(&HAD, Sub(t)
                                      t.WriteByte(1)
                                      t.WriteBytes({&H74, 0, 0, &H4})
                                      t.WriteBVarChar("Microsoft SQL Server")
                                      t.WriteBytes({16, 0, 0, 0})
                                  End Sub)
        tw.WriteEnvChange(4, intPacketSize.ToString(), "4096")
        tw.WriteDone(TokenDone, DoneFinal, 0, 0)
        Return True
    End Function

    ''' <summary>
    ''' A pooled connection that is used again: its transaction ends and it is back in its login
    ''' database.
    ''' </summary>
    Private Sub ResetConnection()
        ' Only the open transaction and the current database are reset here. SQL Server's
        ' connection reset also drops temporary tables and restores SET options, among other
        ' state.
        If blnInTransaction Then
            RunSql("ROLLBACK")
            blnInTransaction = False
        End If
        If Not strDatabase.Equals(strLoginDatabase, StringComparison.OrdinalIgnoreCase) Then UseDatabase(strLoginDatabase)
    End Sub

    Private Sub WriteFailure(ByVal ex As Exception, ByVal bytDone As Byte)
        Dim intNumber As Integer = 50000
        Dim bytSeverity As Byte = 16
        Dim strMessage As String = ex.Message
        If TypeOf ex Is TSqlException Then
            intNumber = CType(ex, TSqlException).Number
            bytSeverity = CType(ex, TSqlException).Severity
        ElseIf TypeOf ex Is SqliteException Then
            strMessage = CType(ex, SqliteException).Message.Replace("SQLite Error " & CType(ex, SqliteException).SqliteErrorCode & ": ", "").TrimEnd("."c).Trim("'"c)
            If strMessage.StartsWith("no such table: ") Then
                intNumber = 208 : strMessage = "Invalid object name '" & strMessage.Substring(15) & "'."
            ElseIf strMessage.StartsWith("no such column: ") Then
                intNumber = 207 : strMessage = "Invalid column name '" & strMessage.Substring(16) & "'."
            ElseIf strMessage.StartsWith("UNIQUE constraint failed") OrElse strMessage.StartsWith("PRIMARY KEY") Then
                intNumber = 2627 : strMessage = "Violation of PRIMARY KEY constraint. Cannot insert duplicate key (" & strMessage & ")."
            ElseIf strMessage.Contains("already exists") Then
                intNumber = 2714 : strMessage = "There is already an object named in the database (" & strMessage & ")."
            ElseIf strMessage.Contains("syntax error") Then
                intNumber = 102 : strMessage = "Incorrect syntax (" & strMessage & ")."
            End If
        End If
        tw.WriteMessage(intNumber, bytSeverity, strMessage)
        tw.WriteDone(bytDone, DoneError, 0, 0)
    End Sub

    ''' <summary>
    ''' An RPC request: sp_executesql with its parameters, or a procedure called by name.
    ''' </summary>
    Private Sub RemoteCall(ByVal bytPayload() As Byte)
        Dim rdr As New TdsReader(bytPayload)
        rdr.SkipAllHeaders()
        Dim intNameLength As Integer = rdr.ReadUShort()
        ' Of the well-known procedure IDs, only 10 (sp_executesql) is recognized here. Any other,
        ' such as sp_prepare or sp_execute, becomes the name sp_unknown and then fails as a
        ' procedure that cannot be found, whereas SQL Server runs them.
        Dim strProcedure As String = If(intNameLength = &HFFFF, If(rdr.ReadUShort() = 10, "sp_executesql", "sp_unknown"), rdr.ReadUnicode(intNameLength))
        rdr.ReadUShort()
        Dim lstNames As New List(Of String)
        Dim lstValues As New List(Of TypedValue)
        Dim lstOutput As New List(Of Boolean)
        Try
            While Not rdr.AtEnd
                Dim strName As String = rdr.ReadUnicode(rdr.ReadByte())
                Dim bytStatus As Byte = rdr.ReadByte()
                lstNames.Add(strName)
                lstOutput.Add((bytStatus And &H1) <> 0)
                lstValues.Add(rdr.ReadTypedValue())
            End While
            Dim dicScope As Dictionary(Of String, Object)
            If strProcedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                dicScope = New Dictionary(Of String, Object)
                ' Parameters are read from index 2 on, so the declaration string at index 1 is
                ' never read and each value keeps the type it was sent with. SQL Server converts
                ' each value to the type declared there.
                For k As Integer = 2 To lstNames.Count - 1
                    dicScope(lstNames(k).ToLowerInvariant()) = Normalize(lstValues(k).Value)
                Next
                ExecuteBatch(CStr(lstValues(0).Value), dicScope, TokenDoneInProc)
            Else
                Dim lstArgs As New List(Of ProcArgument)
                For k As Integer = 0 To lstNames.Count - 1
                    lstArgs.Add(New ProcArgument With {.Name = If(lstNames(k) = "", Nothing, lstNames(k)), .Value = lstValues(k).Value, .IsDefault = False})
                Next
                dicScope = ExecuteProcedure(ObjectName(strProcedure), lstArgs)
            End If
            ' For a procedure called by name, the return status sent here is always 0, whatever
            ' the procedure does. SQL Server sends the value given by the procedure's RETURN.
            tw.WriteByte(&H79)
            tw.WriteInt(0)
            For k As Integer = 0 To lstNames.Count - 1
                If lstOutput(k) Then
                    Dim objValue As Object = Nothing
                    If dicScope IsNot Nothing Then dicScope.TryGetValue(lstNames(k).ToLowerInvariant(), objValue)
                    tw.WriteReturnValue(k, lstNames(k), New TypedValue With {.Type = lstValues(k).Type, .MaxLength = lstValues(k).MaxLength, .Value = objValue})
                End If
            Next
            tw.WriteDone(TokenDoneProc, DoneFinal, 0, 0)
        Catch ex As Exception
            WriteFailure(ex, TokenDoneProc)
        End Try
    End Sub

    ''' <summary>
    ''' Transaction manager requests: begin, commit and rollback of a local transaction.
    ''' </summary>
    Private Sub TransactionRequest(ByVal bytPayload() As Byte)
        Dim rdr As New TdsReader(bytPayload)
        rdr.SkipAllHeaders()
        Try
            Select Case rdr.ReadUShort()
                Case 5
                    BeginTransaction()
                    tw.WriteEnvChangeBytes(8, BitConverter.GetBytes(lngTransaction), New Byte() {})
                Case 7
                    EndTransaction("COMMIT")
                    tw.WriteEnvChangeBytes(9, New Byte() {}, BitConverter.GetBytes(lngTransaction))
                Case 8
                    EndTransaction("ROLLBACK")
                    tw.WriteEnvChangeBytes(10, New Byte() {}, BitConverter.GetBytes(lngTransaction))
                Case Else
                    ' Only begin, commit and rollback requests are served here, and any other
                    ' request fails with 8525. SQL Server also serves save points (request 9) and
                    ' distributed transactions.
                    Throw New TSqlException(8525, "Distributed transactions are not supported here.")
            End Select
            tw.WriteDone(TokenDone, DoneFinal, 0, 0)
        Catch ex As Exception
            WriteFailure(ex, TokenDone)
        End Try
    End Sub

    Private Sub BeginTransaction()
        ' A second BEGIN TRANSACTION fails here. SQL Server allows nesting, which raises
        ' @@TRANCOUNT, and only the outermost COMMIT commits.
        If blnInTransaction Then Throw New TSqlException(8525, "A transaction is already open on this connection.")
        RunSql("BEGIN IMMEDIATE")
        blnInTransaction = True
        lngTransaction += 1
    End Sub

    Private Sub EndTransaction(ByVal strCommand As String)
        If Not blnInTransaction Then Throw New TSqlException(3902, "The " & strCommand & " TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        blnInTransaction = False
        RunSql(strCommand)
    End Sub
#End Region

#Region "Databases"
    Public Sub UseDatabase(ByVal strName As String)
        Dim strReal As String = srv.RealName(strName)
        If strReal Is Nothing Then Throw New TSqlException(911, "Database '" & strName & "' does not exist. Make sure that the name is entered correctly.")
        If blnInTransaction Then Throw New TSqlException(226, "USE statement not allowed within multi-statement transaction.")
        conn.Dispose()
        setAttached.Clear()
        ' Master is an in-memory SQLite database that is opened anew each time it is chosen.
        ' Tables created in master are therefore lost on the next USE or when the session closes,
        ' while SQL Server keeps master on disk.
        conn = ServerState.OpenConnection(If(strReal = "master", ":memory:", srv.DatabasePath(strReal)))
        strDatabase = strReal
    End Sub

    Public Function Attach(ByVal strName As String) As String Implements ITranslateContext.Attach
        Dim strReal As String = srv.RealName(strName)
        If strReal Is Nothing OrElse strReal = "master" Then Throw New TSqlException(911, "Database '" & strName & "' does not exist. Make sure that the name is entered correctly.")
        If Not setAttached.Contains(strReal) Then
            RunSql("ATTACH DATABASE " & New Token(TokenKind.Text, srv.DatabasePath(strReal)).ToSql() & " AS " & New Token(TokenKind.Word, strReal, True).ToSql())
            setAttached.Add(strReal)
        End If
        Return strReal
    End Function

    Public Function DatabaseFiles() As List(Of KeyValuePair(Of String, String)) Implements ITranslateContext.DatabaseFiles
        Return srv.DatabaseFiles()
    End Function

    Public Function IsTextVariable(ByVal strName As String) As Boolean Implements ITranslateContext.IsTextVariable
        Dim objValue As Object = Nothing
        Return dicVariables.TryGetValue(strName.ToLowerInvariant(), objValue) AndAlso TypeOf objValue Is String
    End Function

    Public Function FindFunction(ByVal strName As String) As Tuple(Of List(Of String), List(Of Token)) Implements ITranslateContext.FindFunction
        Dim rtFunction As Routine = LoadRoutine(strName, "F")
        If rtFunction Is Nothing Then Return Nothing
        Return Tuple.Create(rtFunction.Parameters.Select(Function(p) p.Name).ToList(), rtFunction.Body)
    End Function

    Private Function LoadRoutine(ByVal strName As String, ByVal strKind As String) As Routine
        ' No procedure or function is ever found while master is current, so ExecuteProcedure
        ' raises 2812 there. SQL Server runs procedures stored in master.
        If strDatabase = "master" Then Return Nothing
        Using cmd As SqliteCommand = NewCommand("SELECT definition FROM main.__tsql_objects WHERE name = @name AND kind = @kind")
            cmd.Parameters.AddWithValue("@name", strName)
            cmd.Parameters.AddWithValue("@kind", strKind)
            Dim objText As Object = cmd.ExecuteScalar()
            If objText Is Nothing Then Return Nothing
            Return ParseRoutine(Tokenize(CStr(objText)))
        End Using
    End Function

    ''' <summary>
    ''' CREATE PROCEDURE name [(] @p type [= default] [OUTPUT], ... [)] AS body, or CREATE FUNCTION
    ''' name (@p type, ...) RETURNS TABLE AS RETURN (select).
    ''' </summary>
    Private Shared Function ParseRoutine(ByVal lstTokens As List(Of Token)) As Routine
        Dim rt As New Routine
        Dim i As Integer = 2
        While i + 1 < lstTokens.Count AndAlso lstTokens(i + 1).IsSymbol(".")
            i += 2
        End While
        rt.Name = lstTokens(i).Value
        i += 1
        Dim intAs As Integer = i
        Dim intDepth As Integer = 0
        While intAs < lstTokens.Count AndAlso Not (intDepth = 0 AndAlso lstTokens(intAs).IsWord("AS", "RETURNS"))
            If lstTokens(intAs).IsSymbol("(") Then intDepth += 1
            If lstTokens(intAs).IsSymbol(")") Then intDepth -= 1
            intAs += 1
        End While
        Dim lstParams As List(Of Token) = lstTokens.GetRange(i, intAs - i)
        If lstParams.Count > 0 AndAlso lstParams(0).IsSymbol("(") Then lstParams = lstParams.GetRange(1, lstParams.Count - 2)
        For Each lstParam As List(Of Token) In SplitCommas(lstParams)
            If lstParam.Count = 0 Then Continue For
            Dim rp As New RoutineParameter With {.Name = lstParam(0).Value.ToLowerInvariant()}
            Dim k As Integer = 1
            If k < lstParam.Count AndAlso lstParam(k).IsWord("AS") Then k += 1
            Dim intTypeEnd As Integer = k + 1
            If intTypeEnd < lstParam.Count AndAlso lstParam(intTypeEnd).IsSymbol("(") Then intTypeEnd = MatchingParen(lstParam, intTypeEnd) + 1
            rp.TypeName = JoinSql(lstParam.GetRange(k, intTypeEnd - k)).Replace(" ", "")
            k = intTypeEnd
            While k < lstParam.Count
                If lstParam(k).IsSymbol("=") Then
                    Dim intEnd As Integer = k + 1
                    While intEnd < lstParam.Count AndAlso Not lstParam(intEnd).IsWord("OUTPUT", "OUT", "READONLY")
                        intEnd += 1
                    End While
                    rp.DefaultValue = lstParam.GetRange(k + 1, intEnd - k - 1)
                    k = intEnd
                Else
                    If lstParam(k).IsWord("OUTPUT", "OUT") Then rp.IsOutput = True
                    k += 1
                End If
            End While
            rt.Parameters.Add(rp)
        Next
        If intAs < lstTokens.Count AndAlso lstTokens(intAs).IsWord("RETURNS") Then
            ' An inline table-valued function: the SELECT inside RETURN ( ).
            Dim intReturn As Integer = lstTokens.FindIndex(intAs, Function(t) t.IsWord("RETURN"))
            Dim intOpen As Integer = intReturn + 1
            rt.Body = lstTokens.GetRange(intOpen + 1, MatchingParen(lstTokens, intOpen) - intOpen - 1)
        Else
            rt.Body = lstTokens.GetRange(intAs + 1, lstTokens.Count - intAs - 1)
            If rt.Body.Count > 1 AndAlso rt.Body(0).IsWord("BEGIN") AndAlso rt.Body(rt.Body.Count - 1).IsWord("END") AndAlso Not rt.Body(1).IsWord("TRAN", "TRANSACTION") Then
                rt.Body = rt.Body.GetRange(1, rt.Body.Count - 2)
            End If
        End If
        Return rt
    End Function
#End Region

#Region "Statements"
    Public Sub RunScriptBatch(ByVal strSql As String)
        tw = New TdsWriter
        ExecuteBatch(strSql, New Dictionary(Of String, Object), TokenDone)
    End Sub

    Private Sub RunSql(ByVal strSql As String)
        Using cmd As SqliteCommand = NewCommand(strSql)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function NewCommand(ByVal strSql As String) As SqliteCommand
        Dim cmd As SqliteCommand = conn.CreateCommand()
        cmd.CommandText = strSql
        cmd.CommandTimeout = 0
        Return cmd
    End Function

    ''' <summary>
    ''' A command for translated tokens, with each variable they name bound to its value.
    ''' </summary>
    Private Function NewCommand(ByVal lstSql As List(Of Token), ByVal dicScope As Dictionary(Of String, Object)) As SqliteCommand
        Dim cmd As SqliteCommand = NewCommand(JoinSql(lstSql))
        For Each strName As String In lstSql.Where(Function(t) t.Kind = TokenKind.Variable).Select(Function(t) t.Value.ToLowerInvariant()).Distinct()
            Dim objValue As Object = Nothing
            If Not dicScope.TryGetValue(strName, objValue) Then Throw New TSqlException(137, "Must declare the scalar variable """ & strName & """.", 15)
            cmd.Parameters.AddWithValue(strName, If(objValue, DBNull.Value))
        Next
        Return cmd
    End Function

    Public Sub ExecuteBatch(ByVal strSql As String, ByVal dicScope As Dictionary(Of String, Object), ByVal bytDone As Byte)
        ExecuteStatements(SplitStatements(Tokenize(strSql)), dicScope, bytDone)
    End Sub

    Private Sub ExecuteStatements(ByVal lstStatements As List(Of List(Of Token)), ByVal dicScope As Dictionary(Of String, Object), ByVal bytDone As Byte)
        For k As Integer = 0 To lstStatements.Count - 1
            Dim dicSaved As Dictionary(Of String, Object) = dicVariables
            dicVariables = dicScope
            Try
                ExecuteStatement(lstStatements(k), dicScope, bytDone, k = 0)
            Finally
                dicVariables = dicSaved
            End Try
        Next
    End Sub

    Private Sub ExecuteStatement(ByVal lstTokens As List(Of Token), ByVal dicScope As Dictionary(Of String, Object), ByVal bytDone As Byte, ByVal blnFirst As Boolean)
        Dim tokFirst As Token = lstTokens(0)
        Dim strFirst As String = If(tokFirst.Kind = TokenKind.Word AndAlso Not tokFirst.Quoted, tokFirst.Value.ToUpperInvariant(), "")
        Select Case strFirst
            Case "SELECT", "WITH"
                If strFirst = "WITH" AndAlso lstTokens.Any(Function(t) t.IsWord("INSERT", "UPDATE", "DELETE")) Then
                    RunChange(lstTokens, dicScope, bytDone)
                Else
                    RunQuery(lstTokens, dicScope, bytDone)
                End If
            Case "INSERT", "UPDATE", "DELETE"
                RunChange(lstTokens, dicScope, bytDone)
            Case "TRUNCATE"
                ' TRUNCATE runs as DELETE FROM, so an AUTOINCREMENT column goes on from its last
                ' value. SQL Server's TRUNCATE TABLE reseeds the identity.
                Dim lstDelete As New List(Of Token) From {New Token(TokenKind.Word, "DELETE"), New Token(TokenKind.Word, "FROM")}
                lstDelete.AddRange(lstTokens.Skip(2))
                RunChange(lstDelete, dicScope, bytDone)
            Case "CREATE"
                CreateStatement(lstTokens, dicScope, bytDone)
            Case "DROP"
                DropStatement(lstTokens, bytDone)
            Case "EXEC", "EXECUTE"
                ExecStatement(lstTokens, 1, dicScope, bytDone)
            Case "DECLARE"
                For Each lstDeclare As List(Of Token) In SplitCommas(lstTokens.Skip(1).ToList())
                    Dim intEquals As Integer = lstDeclare.FindIndex(Function(t) t.IsSymbol("="))
                    ' The declared type is not applied here: the variable holds whatever its
                    ' initial value evaluates to. SQL Server converts that value to the declared
                    ' type.
                    Dim objValue As Object = If(intEquals > 0, Evaluate(lstDeclare.Skip(intEquals + 1).ToList(), dicScope), Nothing)
                    dicScope(lstDeclare(0).Value.ToLowerInvariant()) = objValue
                Next
            Case "SET"
                ' SET options such as SET NOCOUNT ON are accepted and ignored; only assigning a
                ' variable has an effect. SQL Server applies these options.
                If lstTokens.Count > 2 AndAlso lstTokens(1).Kind = TokenKind.Variable Then
                    dicScope(lstTokens(1).Value.ToLowerInvariant()) = Evaluate(lstTokens.Skip(3).ToList(), dicScope)
                End If
            Case "USE"
                Dim strOld As String = strDatabase
                UseDatabase(lstTokens(1).Value)
                tw.WriteEnvChange(1, strDatabase, strOld)
            Case "BEGIN"
                If lstTokens.Count > 1 AndAlso lstTokens(1).IsWord("TRAN", "TRANSACTION") Then BeginTransaction()
            Case "COMMIT", "ROLLBACK"
                EndTransaction(strFirst)
            ' These statements are ignored. PRINT sends no message, and RETURN does not stop the
            ' batch or procedure, so the statements after it still run, unlike in SQL Server.
            Case "END", "PRINT", "RETURN"
            Case "RESTORE"
                RestoreStatement(lstTokens, dicScope, bytDone)
            Case "BACKUP"
                Dim intDisk As Integer = lstTokens.FindIndex(Function(t) t.IsWord("DISK"))
                srv.Backup(lstTokens(2).Value, CStr(Evaluate(lstTokens.GetRange(intDisk + 2, 1), dicScope)))
                tw.WriteMessage(3014, 0, "BACKUP DATABASE successfully processed.")
                tw.WriteDone(bytDone, DoneMore, 0, 0)
            Case "KILL"
                srv.Kill(CInt(lstTokens(1).Value), Me)
                tw.WriteDone(bytDone, DoneMore, 0, 0)
            Case Else
                ' SQL Server runs a procedure named as the first statement of a batch without EXEC.
                If blnFirst AndAlso tokFirst.Kind = TokenKind.Word Then
                    ExecStatement(lstTokens, 0, dicScope, bytDone)
                Else
                    Throw New TSqlException(102, "Incorrect syntax near '" & tokFirst.Value & "'.", 15)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' A query: its rows go to the client with the SQL Server type of each column, from the
    ''' declared column type or, for expressions, from the values.
    ''' </summary>
    Private Sub RunQuery(ByVal lstTokens As List(Of Token), ByVal dicScope As Dictionary(Of String, Object), ByVal bytDone As Byte)
        Dim lstNames As New List(Of String)
        Dim lstDeclared As New List(Of String)
        Dim lstRows As New List(Of Object())
        Using cmd As SqliteCommand = NewCommand(New Translator(Me).Rewrite(lstTokens), dicScope)
            Using rdr As SqliteDataReader = cmd.ExecuteReader()
                For k As Integer = 0 To rdr.FieldCount - 1
                    lstNames.Add(rdr.GetName(k))
                    lstDeclared.Add(rdr.GetDataTypeName(k).ToLowerInvariant())
                Next
                While rdr.Read()
                    Dim objRow(rdr.FieldCount - 1) As Object
                    For k As Integer = 0 To rdr.FieldCount - 1
                        objRow(k) = If(rdr.IsDBNull(k), Nothing, rdr.GetValue(k))
                    Next
                    lstRows.Add(objRow)
                End While
            End Using
        End Using
        Dim lstTypes As New List(Of ColumnType)
        Dim lstLengths As New List(Of Integer)
        For k As Integer = 0 To lstNames.Count - 1
            Dim intColumn As Integer = k
            Dim lstValues As List(Of Object) = lstRows.Select(Function(r) r(intColumn)).Where(Function(v) v IsNot Nothing).ToList()
            Dim ctType As ColumnType
            Select Case lstDeclared(k)
                Case "bigint" : ctType = ColumnType.Int8
                Case "int", "smallint", "tinyint" : ctType = ColumnType.Int4
                Case "bit" : ctType = ColumnType.Bit
                ' Decimal, numeric and money columns go to the client as float, and every date
                ' type goes as datetime. Uniqueidentifier goes as nvarchar. SQL Server sends each
                ' of these as its own type, which keeps exact decimals.
                Case "float", "real", "decimal", "numeric", "money", "double" : ctType = ColumnType.Float
                Case "datetime", "date", "smalldatetime", "datetime2" : ctType = ColumnType.DateTime
                Case "nvarchar", "varchar", "nchar", "char", "ntext", "text", "uniqueidentifier" : ctType = ColumnType.NVarChar
                Case Else
                    If (lstValues.Count > 0 OrElse lstDeclared(k) = "integer") AndAlso lstValues.All(Function(v) TypeOf v Is Long) Then
                        ctType = If(lstValues.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue), ColumnType.Int4, ColumnType.Int8)
                    ElseIf lstValues.Count > 0 AndAlso lstValues.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Double) Then
                        ctType = ColumnType.Float
                    ElseIf lstValues.Count > 0 AndAlso lstValues.All(Function(v) TypeOf v Is String AndAlso DateTime.TryParseExact(CStr(v), StoredFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, Nothing)) Then
                        ' Expressions over datetimes (isnull, case) give the stored datetime form.
                        ctType = ColumnType.DateTime
                    Else
                        ctType = ColumnType.NVarChar
                    End If
            End Select
            lstTypes.Add(ctType)
            lstLengths.Add(If(ctType = ColumnType.NVarChar AndAlso lstValues.Any(Function(v) TypeOf v Is String AndAlso CStr(v).Length > 4000), &HFFFF, 8000))
        Next
        tw.WriteRowset(lstNames, lstTypes, lstLengths, lstRows, bytDone)
    End Sub

    Private Sub RunChange(ByVal lstTokens As List(Of Token), ByVal dicScope As Dictionary(Of String, Object), ByVal bytDone As Byte)
        Using cmd As SqliteCommand = NewCommand(New Translator(Me).Rewrite(lstTokens), dicScope)
            Dim intCount As Integer = cmd.ExecuteNonQuery()
            tw.WriteDone(bytDone, DoneMore Or DoneCount, If(lstTokens(0).IsWord("INSERT"), &HC3, If(lstTokens(0).IsWord("DELETE"), &HC4, &HC5)), intCount)
        End Using
    End Sub

    ''' <summary>
    ''' The value of an expression: literals and variables as they are, anything else through
    ''' SQLite.
    ''' </summary>
    Private Function Evaluate(ByVal lstExpression As List(Of Token), ByVal dicScope As Dictionary(Of String, Object)) As Object
        If lstExpression.Count = 1 Then
            Dim tok As Token = lstExpression(0)
            Select Case tok.Kind
                Case TokenKind.Text : Return tok.Value
                Case TokenKind.Variable
                    Dim objValue As Object = Nothing
                    If Not dicScope.TryGetValue(tok.Value.ToLowerInvariant(), objValue) Then Throw New TSqlException(137, "Must declare the scalar variable """ & tok.Value & """.", 15)
                    Return objValue
                Case TokenKind.Word
                    If tok.IsWord("NULL") Then Return Nothing
            End Select
        End If
        Dim lstSelect As New List(Of Token) From {New Token(TokenKind.Word, "SELECT")}
        lstSelect.AddRange(lstExpression)
        Using cmd As SqliteCommand = NewCommand(New Translator(Me).Rewrite(lstSelect), dicScope)
            Dim objValue As Object = cmd.ExecuteScalar()
            Return If(TypeOf objValue Is DBNull, Nothing, objValue)
        End Using
    End Function

    Private Sub CreateStatement(ByVal lstTokens As List(Of Token), ByVal dicScope As Dictionary(Of String, Object), ByVal bytDone As Byte)
        Dim tokWhat As Token = lstTokens(1)
        If tokWhat.IsWord("DATABASE") Then
            srv.CreateDatabase(lstTokens(2).Value)
        ElseIf tokWhat.IsWord("PROC", "PROCEDURE", "FUNCTION") Then
            Dim rt As Routine = ParseRoutine(lstTokens)
            ' INSERT OR REPLACE overwrites an existing procedure or function of the same name. SQL
            ' Server's CREATE fails with error 2714 when the name is already taken.
            Using cmd As SqliteCommand = NewCommand("INSERT OR REPLACE INTO main.__tsql_objects VALUES (@name, @kind, @definition)")
                cmd.Parameters.AddWithValue("@name", rt.Name)
                cmd.Parameters.AddWithValue("@kind", If(tokWhat.IsWord("FUNCTION"), "F", "P"))
                cmd.Parameters.AddWithValue("@definition", JoinSql(lstTokens))
                cmd.ExecuteNonQuery()
            End Using
        ElseIf tokWhat.IsWord("TABLE") Then
            CreateTable(lstTokens)
        Else
            RunChange(lstTokens, dicScope, bytDone)
            Return
        End If
        tw.WriteDone(bytDone, DoneMore, 0, 0)
    End Sub

    ''' <summary>
    ''' CREATE TABLE with SQL Server's column types kept as SQLite's declared types: IDENTITY
    ''' becomes an autoincrement key, text compares without regard to case, and each datetime
    ''' column gets triggers that store what is written to it in the datetime form.
    ''' </summary>
    Private Sub CreateTable(ByVal lstTokens As List(Of Token))
        Dim intOpen As Integer = lstTokens.FindIndex(Function(t) t.IsSymbol("("))
        Dim lstName As List(Of Token) = New Translator(Me).Rewrite(lstTokens.GetRange(2, intOpen - 2))
        Dim strTable As String = lstName(lstName.Count - 1).Value
        Dim lstColumns As New List(Of String)
        Dim lstDates As New List(Of String)
        Dim blnIdentity As Boolean = False
        For Each lstDef As List(Of Token) In SplitCommas(lstTokens.GetRange(intOpen + 1, MatchingParen(lstTokens, intOpen) - intOpen - 1))
            If lstDef.Count = 0 Then Continue For
            If lstDef(0).IsWord("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX") Then
                Dim intKey As Integer = lstDef.FindIndex(Function(t) t.IsWord("PRIMARY", "UNIQUE"))
                Dim intList As Integer = lstDef.FindIndex(Function(t) t.IsSymbol("("))
                If intKey >= 0 AndAlso intList > 0 AndAlso Not (blnIdentity AndAlso lstDef(intKey).IsWord("PRIMARY")) Then
                    Dim lstKeys As List(Of Token) = lstDef.GetRange(intList + 1, MatchingParen(lstDef, intList) - intList - 1).Where(Function(t) Not t.IsWord("ASC", "DESC")).ToList()
                    lstColumns.Add(lstDef(intKey).Value.ToUpperInvariant() & If(lstDef(intKey).IsWord("PRIMARY"), " KEY", "") & " (" & JoinSql(lstKeys) & ")")
                End If
                Continue For
            End If
            Dim strColumn As String = New Token(TokenKind.Word, lstDef(0).Value, True).ToSql()
            Dim intTypeEnd As Integer = 2
            If intTypeEnd < lstDef.Count AndAlso lstDef(intTypeEnd).IsSymbol("(") Then intTypeEnd = MatchingParen(lstDef, intTypeEnd) + 1
            Dim strType As String = JoinSql(lstDef.GetRange(1, intTypeEnd - 1)).Replace(" ", "")
            If strType.ToLowerInvariant().EndsWith("(max)") Then strType = strType.Substring(0, strType.Length - 5)
            Dim strBase As String = strType.Split("("c)(0).ToLowerInvariant()
            If lstDef.Any(Function(t) t.IsWord("IDENTITY")) Then
                blnIdentity = True
                ' An IDENTITY column is also made the primary key here, and a separate PRIMARY KEY
                ' constraint in the same table is then left out. In SQL Server, IDENTITY makes no
                ' key by itself.
                lstColumns.Add(strColumn & " INTEGER PRIMARY KEY AUTOINCREMENT")
                Continue For
            End If
            Dim sbColumn As New StringBuilder(strColumn & " " & strType)
            If strBase.Contains("char") OrElse strBase.Contains("text") Then sbColumn.Append(" COLLATE NOCASE")
            If strBase.Contains("date") Then lstDates.Add(strColumn)
            Dim k As Integer = intTypeEnd
            While k < lstDef.Count
                If lstDef(k).IsWord("NOT") AndAlso k + 1 < lstDef.Count AndAlso lstDef(k + 1).IsWord("NULL") Then
                    sbColumn.Append(" NOT NULL") : k += 2
                ElseIf lstDef(k).IsWord("PRIMARY") Then
                    sbColumn.Append(" PRIMARY KEY") : k += 2
                ElseIf lstDef(k).IsWord("UNIQUE") Then
                    sbColumn.Append(" UNIQUE") : k += 1
                ElseIf lstDef(k).IsWord("DEFAULT") Then
                    Dim intEnd As Integer = k + 1
                    If lstDef(intEnd).IsSymbol("(") Then intEnd = MatchingParen(lstDef, intEnd)
                    sbColumn.Append(" DEFAULT " & JoinSql(New Translator(Me).Rewrite(lstDef.GetRange(k + 1, intEnd - k))))
                    k = intEnd + 1
                Else
                    k += 1
                End If
            End While
            lstColumns.Add(sbColumn.ToString())
        Next
        Dim strQuoted As String = New Token(TokenKind.Word, strTable, True).ToSql()
        Dim strSchema As String = If(lstName.Count > 1, lstName(0).ToSql() & ".", "")
        RunSql("CREATE TABLE " & strSchema & strQuoted & " (" & String.Join(", ", lstColumns) & ")")
        For Each strDate As String In lstDates
            For Each strEvent As String In {"INSERT", "UPDATE OF " & strDate}
                Dim strTrigger As String = New Token(TokenKind.Word, "__tsql_" & strTable & "_" & strDate.Trim(""""c) & "_" & strEvent.Split(" "c)(0), True).ToSql()
                RunSql("CREATE TRIGGER " & strSchema & strTrigger & " AFTER " & strEvent & " ON " & strQuoted & " FOR EACH ROW WHEN NEW." & strDate & " IS NOT NULL BEGIN UPDATE " & strQuoted &
                       " SET " & strDate & " = tsql_datetime(NEW." & strDate & ") WHERE rowid = NEW.rowid AND " & strDate & " IS NOT tsql_datetime(NEW." & strDate & "); END")
            Next
        Next
    End Sub

    Private Sub DropStatement(ByVal lstTokens As List(Of Token), ByVal bytDone As Byte)
        If lstTokens(1).IsWord("DATABASE") Then
            srv.DropDatabase(lstTokens(2).Value, Me)
        ElseIf lstTokens(1).IsWord("PROC", "PROCEDURE", "FUNCTION") Then
            ' Rows are deleted by name whatever their kind, and a name that is not there gives no
            ' error. SQL Server's DROP raises error 3701 for an object that does not exist.
            Using cmd As SqliteCommand = NewCommand("DELETE FROM main.__tsql_objects WHERE name = @name")
                cmd.Parameters.AddWithValue("@name", lstTokens(lstTokens.Count - 1).Value)
                cmd.ExecuteNonQuery()
            End Using
        Else
            RunSql(New Translator(Me).Translate(lstTokens))
        End If
        tw.WriteDone(bytDone, DoneMore, 0, 0)
    End Sub

    ''' <summary>
    ''' RESTORE FILELISTONLY FROM DISK = 'file', and RESTORE DATABASE [x] FROM DISK = 'file'
    ''' [WITH MOVE ..., REPLACE]: the files go where the server keeps the database.
    ''' </summary>
    Private Sub RestoreStatement(ByVal lstTokens As List(Of Token), ByVal dicScope As Dictionary(Of String, Object), ByVal bytDone As Byte)
        Dim intDisk As Integer = lstTokens.FindIndex(Function(t) t.IsWord("DISK"))
        Dim strFile As String = CStr(Evaluate(lstTokens.GetRange(intDisk + 2, 1), dicScope))
        If lstTokens(1).IsWord("FILELISTONLY") Then
            Dim strName As String = srv.BackupName(strFile)
            Dim strData As String = srv.DatabasePath(strName)
            ' Only three columns per file are returned here. SQL Server's RESTORE FILELISTONLY
            ' returns many more, such as FileId and Size.
            Dim lstRows As New List(Of Object()) From {
                New Object() {strName, strData, "D"},
                New Object() {strName & "_log", strData.Substring(0, strData.Length - 4) & "_log.ldf", "L"}}
            tw.WriteRowset(New List(Of String) From {"LogicalName", "PhysicalName", "Type"}, New List(Of ColumnType) From {ColumnType.NVarChar, ColumnType.NVarChar, ColumnType.NVarChar},
                           New List(Of Integer) From {256, 520, 2}, lstRows, bytDone)
            Return
        End If
        Dim blnReplace As Boolean = lstTokens.Skip(intDisk).Any(Function(t) t.IsWord("REPLACE"))
        srv.Restore(lstTokens(2).Value, strFile, Me, blnReplace)
        tw.WriteMessage(3014, 0, "RESTORE DATABASE successfully processed.")
        tw.WriteDone(bytDone, DoneMore, 0, 0)
    End Sub

    ''' <summary>
    ''' EXEC('dynamic SQL'), or EXEC procedure with its arguments by position or by name.
    ''' </summary>
    Private Sub ExecStatement(ByVal lstTokens As List(Of Token), ByVal intStart As Integer, ByVal dicScope As Dictionary(Of String, Object), ByVal bytDone As Byte)
        If lstTokens(intStart).IsSymbol("(") Then
            Dim strSql As Object = Evaluate(lstTokens.GetRange(intStart + 1, MatchingParen(lstTokens, intStart) - intStart - 1), dicScope)
            ExecuteBatch(CStr(strSql), New Dictionary(Of String, Object), bytDone)
            Return
        End If
        Dim i As Integer = intStart
        If lstTokens(i).Kind = TokenKind.Variable AndAlso i + 1 < lstTokens.Count AndAlso lstTokens(i + 1).IsSymbol("=") Then i += 2
        While i + 1 < lstTokens.Count AndAlso lstTokens(i + 1).IsSymbol(".")
            i += 2
        End While
        Dim strProcedure As String = lstTokens(i).Value
        Dim lstArgs As New List(Of ProcArgument)
        For Each lstArg As List(Of Token) In SplitCommas(lstTokens.Skip(i + 1).ToList())
            If lstArg.Count = 0 Then Continue For
            Dim arg As New ProcArgument
            If lstArg.Count > 2 AndAlso lstArg(0).Kind = TokenKind.Variable AndAlso lstArg(1).IsSymbol("=") Then
                arg.Name = lstArg(0).Value
                lstArg = lstArg.Skip(2).ToList()
            End If
            If lstArg(lstArg.Count - 1).IsWord("OUTPUT", "OUT") Then
                lstArg = lstArg.Take(lstArg.Count - 1).ToList()
                arg.OutputTo = lstArg(0).Value.ToLowerInvariant()
            End If
            If lstArg.Count = 1 AndAlso lstArg(0).IsWord("DEFAULT") Then
                arg.IsDefault = True
            Else
                arg.Value = Evaluate(lstArg, dicScope)
            End If
            lstArgs.Add(arg)
        Next
        Dim dicResult As Dictionary(Of String, Object) = ExecuteProcedure(strProcedure, lstArgs)
        For Each arg As ProcArgument In lstArgs.Where(Function(a) a.OutputTo IsNot Nothing)
            If arg.Name IsNot Nothing AndAlso dicResult.ContainsKey(arg.Name.ToLowerInvariant()) Then dicScope(arg.OutputTo) = dicResult(arg.Name.ToLowerInvariant())
        Next
        tw.WriteDone(bytDone, DoneMore, 0, 0)
    End Sub

    ''' <summary>
    ''' Runs a procedure and returns its variables, among them its OUTPUT parameters.
    ''' </summary>
    Private Function ExecuteProcedure(ByVal strProcedure As String, ByVal lstArgs As List(Of ProcArgument)) As Dictionary(Of String, Object)
        Dim dicScope As New Dictionary(Of String, Object)
        Select Case strProcedure.ToLowerInvariant()
            Case "sp_who"
                Dim lstRows As New List(Of Object())
                For Each ses As Session In srv.Sessions().OrderBy(Function(s) s.Spid)
                    lstRows.Add(New Object() {ses.Spid, 0, If(ses Is Me, "runnable", "sleeping"), "sa", ses.HostName, "0", ses.DatabaseName, If(ses Is Me, "SELECT", "AWAITING COMMAND"), 0})
                Next
                Dim lstNames As New List(Of String) From {"spid", "ecid", "status", "loginame", "hostname", "blk", "dbname", "cmd", "request_id"}
                Dim lstTypes As New List(Of ColumnType) From {ColumnType.Int4, ColumnType.Int4, ColumnType.NVarChar, ColumnType.NVarChar, ColumnType.NVarChar, ColumnType.NVarChar, ColumnType.NVarChar, ColumnType.NVarChar, ColumnType.Int4}
                tw.WriteRowset(lstNames, lstTypes, lstNames.Select(Function(n) 256).ToList(), lstRows, TokenDoneInProc)
                Return dicScope
            Case "sp_grantlogin", "sp_grantdbaccess", "sp_addrolemember"
                ' Logins are not kept: the grants succeed.
                Return dicScope
        End Select
        Dim rt As Routine = LoadRoutine(strProcedure, "P")
        If rt Is Nothing Then Throw New TSqlException(2812, "Could not find stored procedure '" & strProcedure & "'.")
        For k As Integer = 0 To rt.Parameters.Count - 1
            Dim rp As RoutineParameter = rt.Parameters(k)
            Dim arg As ProcArgument = lstArgs.FirstOrDefault(Function(a) a.Name IsNot Nothing AndAlso a.Name.Equals(rp.Name, StringComparison.OrdinalIgnoreCase))
            If arg Is Nothing AndAlso k < lstArgs.Count AndAlso lstArgs(k).Name Is Nothing Then arg = lstArgs(k)
            If arg IsNot Nothing AndAlso Not arg.IsDefault Then
                dicScope(rp.Name) = Coerce(arg.Value, rp.TypeName)
            ElseIf rp.DefaultValue IsNot Nothing Then
                dicScope(rp.Name) = Coerce(Evaluate(rp.DefaultValue, dicScope), rp.TypeName)
            ElseIf rp.IsOutput Then
                dicScope(rp.Name) = Nothing
            Else
                Throw New TSqlException(201, "Procedure or function '" & rt.Name & "' expects parameter '" & rp.Name & "', which was not supplied.")
            End If
        Next
        If lstArgs.Count > rt.Parameters.Count Then Throw New TSqlException(8144, "Procedure or function " & rt.Name & " has too many arguments specified.")
        ExecuteStatements(SplitStatements(rt.Body), dicScope, TokenDoneInProc)
        Return dicScope
    End Function

    ''' <summary>
    ''' A value as a parameter of that SQL Server type holds it.
    ''' </summary>
    Private Shared Function Coerce(ByVal objValue As Object, ByVal strType As String) As Object
        If objValue Is Nothing Then Return Nothing
        Dim strBase As String = strType.Split("("c)(0).ToLowerInvariant()
        If strBase.Contains("char") OrElse strBase.Contains("text") Then
            Dim strText As String = If(TypeOf objValue Is Double, CDbl(objValue).ToString(CultureInfo.InvariantCulture), Convert.ToString(objValue, CultureInfo.InvariantCulture))
            Dim intLength As Integer
            If strType.Contains("(") AndAlso Integer.TryParse(strType.Split("("c)(1).TrimEnd(")"c), intLength) AndAlso strText.Length > intLength Then strText = strText.Substring(0, intLength)
            Return Normalize(strText)
        End If
        Try
            Return SqlFunctions.ConvertTo(strBase, If(TypeOf objValue Is String, CStr(objValue).Trim(), objValue), Nothing)
        Catch ex As InvalidCastException
            Throw New TSqlException(245, "Conversion failed when converting the value '" & objValue.ToString() & "' to data type " & strBase & ".")
        End Try
    End Function
#End Region
End Class
