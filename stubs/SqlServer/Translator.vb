' Part of the SQL Server stand-in: turns the T-SQL of one statement into SQLite's SQL with SQL
' Server's meaning.

''' <summary>
''' What the translation needs to know of the session it runs in.
''' </summary>
Public Interface ITranslateContext
    ReadOnly Property DatabaseName As String
    ''' <summary>Makes another database of the server readable under its name; returns that name.</summary>
    Function Attach(ByVal strDatabase As String) As String
    Function DatabaseFiles() As List(Of KeyValuePair(Of String, String))
    Function IsTextVariable(ByVal strName As String) As Boolean
    ''' <summary>The parameters and the SELECT of a table-valued function of the database, or Nothing.</summary>
    Function FindFunction(ByVal strName As String) As Tuple(Of List(Of String), List(Of Token))
End Interface

Public Class Translator
    Private ReadOnly ctx As ITranslateContext

    Private Shared ReadOnly strTextFunctions() As String = {"substring", "substr", "left", "right", "replace", "ltrim", "rtrim", "upper", "lower"}

    Public Sub New(ByVal context As ITranslateContext)
        ctx = context
    End Sub

    Public Function Translate(ByVal lstTokens As List(Of Token)) As String
        Return JoinSql(Rewrite(lstTokens))
    End Function

    ''' <summary>
    ''' The statement's tokens as SQLite reads them: names, functions, literals, then the + that
    ''' joins text.
    ''' </summary>
    Public Function Rewrite(ByVal lstTokens As List(Of Token)) As List(Of Token)
        Dim lstOut As List(Of Token) = RewriteNamesAndFunctions(lstTokens)
        For i As Integer = 0 To lstOut.Count - 1
            If lstOut(i).Kind = TokenKind.Text Then
                Dim objValue As Object = Normalize(lstOut(i).Value)
                If Not Object.Equals(objValue, lstOut(i).Value) Then lstOut(i) = New Token(TokenKind.Text, CStr(objValue))
            End If
        Next
        For i As Integer = 0 To lstOut.Count - 1
            If lstOut(i).IsSymbol("+") AndAlso i > 0 AndAlso i < lstOut.Count - 1 Then
                ' The choice rests only on the tokens beside the +: a literal, a text variable, or
                ' a text function, CONVERT or CAST to a character type. Two plain character
                ' columns keep +, which SQLite adds as numbers, unlike SQL Server, where + between
                ' character columns joins them.
                If IsText(lstOut, i - 1, False) OrElse IsText(lstOut, i + 1, True) Then lstOut(i) = New Token(TokenKind.Symbol, "||")
            End If
        Next
        Return lstOut
    End Function

    Private Function RewriteNamesAndFunctions(ByVal lstTokens As List(Of Token)) As List(Of Token)
        Dim lstOut As New List(Of Token)
        Dim i As Integer = 0
        While i < lstTokens.Count
            Dim tok As Token = lstTokens(i)
            Dim tokNext As Token = If(i + 1 < lstTokens.Count, lstTokens(i + 1), Nothing)
            If tok.Kind = TokenKind.Word AndAlso tokNext IsNot Nothing AndAlso tokNext.IsSymbol(".") AndAlso (i = 0 OrElse Not lstTokens(i - 1).IsSymbol(".")) Then
                ' A dotted name: database.schema.object, schema.object or alias.column.
                Dim lstParts As New List(Of Token) From {tok}
                Dim j As Integer = i + 1
                While j < lstTokens.Count AndAlso lstTokens(j).IsSymbol(".")
                    If j + 1 < lstTokens.Count AndAlso lstTokens(j + 1).IsSymbol(".") Then
                        lstParts.Add(Nothing)
                        j += 1
                    ElseIf j + 1 < lstTokens.Count AndAlso lstTokens(j + 1).Kind = TokenKind.Word Then
                        lstParts.Add(lstTokens(j + 1))
                        j += 2
                    ElseIf j + 1 < lstTokens.Count AndAlso lstTokens(j + 1).IsSymbol("*") Then
                        lstParts.Add(lstTokens(j + 1))
                        j += 2
                    Else
                        Exit While
                    End If
                End While
                Dim lstName As List(Of Token) = ResolveName(lstParts)
                If lstName.Count = 1 AndAlso lstName(0).Kind = TokenKind.Word AndAlso j < lstTokens.Count AndAlso lstTokens(j).IsSymbol("(") Then
                    ' dbo.Function(...)
                    Dim intEnd As Integer = MatchingParen(lstTokens, j)
                    Dim lstCall As List(Of Token) = RewriteCall(lstName(0), lstTokens.GetRange(j + 1, intEnd - j - 1))
                    If lstCall IsNot Nothing Then
                        lstOut.AddRange(lstCall)
                        i = intEnd + 1
                        Continue While
                    End If
                End If
                lstOut.AddRange(lstName)
                i = j
                Continue While
            End If
            If tok.Kind = TokenKind.Word AndAlso Not tok.Quoted AndAlso tokNext IsNot Nothing AndAlso tokNext.IsSymbol("(") Then
                Dim intClose As Integer = MatchingParen(lstTokens, i + 1)
                Dim lstInner As List(Of Token) = lstTokens.GetRange(i + 2, intClose - i - 2)
                Dim lstCall As List(Of Token) = RewriteCall(tok, lstInner)
                If lstCall IsNot Nothing Then
                    lstOut.AddRange(lstCall)
                    i = intClose + 1
                    Continue While
                End If
            End If
            lstOut.Add(tok)
            i += 1
        End While
        Return lstOut
    End Function

    Private Function ResolveName(ByVal lstParts As List(Of Token)) As List(Of Token)
        Dim strFirst As String = lstParts(0).Value
        If lstParts.Count = 3 AndAlso lstParts(2) IsNot Nothing Then
            Dim tokObject As Token = lstParts(2)
            If strFirst.Equals("master", StringComparison.OrdinalIgnoreCase) AndAlso tokObject.Value.Equals("sysdatabases", StringComparison.OrdinalIgnoreCase) Then
                Return RawList(DatabaseTable(True))
            End If
            If strFirst.Equals(ctx.DatabaseName, StringComparison.OrdinalIgnoreCase) Then Return New List(Of Token) From {Named(tokObject)}
            Return RawList("""" & ctx.Attach(strFirst) & """." & Named(tokObject).ToSql())
        End If
        If lstParts.Count = 2 AndAlso lstParts(1) IsNot Nothing Then
            If strFirst.Equals("dbo", StringComparison.OrdinalIgnoreCase) Then Return New List(Of Token) From {Named(lstParts(1))}
            If strFirst.Equals("sys", StringComparison.OrdinalIgnoreCase) Then
                Select Case lstParts(1).Value.ToLowerInvariant()
                    Case "objects", "tables"
                        ' Unlike SQL Server, only tables are listed here, every type is 'U' and
                        ' object_id is the lower-cased name as text, not an integer; SQL Server's
                        ' sys.objects also lists views, procedures, constraints and more.
                        Return RawList("(SELECT name AS name, lower(name) AS object_id, 'U' AS type FROM main.sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite!_%' ESCAPE '!' AND name NOT LIKE '!_!_tsql%' ESCAPE '!')")
                    Case "databases"
                        Return RawList(DatabaseTable(False))
                End Select
            End If
        End If
        Dim lstOut As New List(Of Token)
        For k As Integer = 0 To lstParts.Count - 1
            If k > 0 Then lstOut.Add(New Token(TokenKind.Symbol, "."))
            If lstParts(k) IsNot Nothing Then lstOut.Add(lstParts(k))
        Next
        Return lstOut
    End Function

    ''' <summary>
    ''' A table name: quoted, so that SQLite reads a name that is one of its own keywords as a name.
    ''' </summary>
    Private Shared Function Named(ByVal tok As Token) As Token
        Return New Token(TokenKind.Word, tok.Value, True)
    End Function

    Private Shared Function RawList(ByVal strSql As String) As List(Of Token)
        Return New List(Of Token) From {New Token(TokenKind.Raw, strSql)}
    End Function

    ''' <summary>
    ''' sys.databases and master..sysdatabases: one row a database of the server.
    ''' </summary>
    Private Function DatabaseTable(ByVal blnWithFile As Boolean) As String
        Dim lstRows As New List(Of String)
        For Each kvp In ctx.DatabaseFiles()
            lstRows.Add("SELECT " & New Token(TokenKind.Text, kvp.Key).ToSql() & " COLLATE NOCASE AS name" &
                        If(blnWithFile, ", " & New Token(TokenKind.Text, kvp.Value).ToSql() & " AS filename", ""))
        Next
        ' Each row has only name, plus filename for master..sysdatabases; SQL Server gives these
        ' views many more columns, such as the database's id.
        Return "(" & String.Join(" UNION ALL ", lstRows) & ")"
    End Function

    ''' <summary>
    ''' Functions that SQLite lacks or names otherwise; Nothing leaves the call as it is.
    ''' </summary>
    Private Function RewriteCall(ByVal tokName As Token, ByVal lstArgs As List(Of Token)) As List(Of Token)
        Dim strName As String = tokName.Value.ToLowerInvariant()
        Select Case strName
            Case "isnull"
                ' ifnull keeps the replacement as it is; SQL Server's ISNULL gives the result the
                ' type of its first argument, so there a longer replacement for a varchar(2) value
                ' is cut to two characters.
                Return Wrap("ifnull", RewriteNamesAndFunctions(lstArgs))
            Case "convert"
                Dim lstParts As List(Of List(Of Token)) = SplitCommas(lstArgs)
                Dim lstInner As New List(Of Token) From {New Token(TokenKind.Text, JoinSql(lstParts(0)))}
                For k As Integer = 1 To lstParts.Count - 1
                    lstInner.Add(New Token(TokenKind.Symbol, ","))
                    lstInner.AddRange(RewriteNamesAndFunctions(lstParts(k)))
                Next
                Return Wrap("tsql_convert", lstInner)
            Case "cast"
                Dim intAs As Integer = lstArgs.FindLastIndex(Function(t) t.IsWord("AS"))
                Dim strType As String = JoinSql(lstArgs.Skip(intAs + 1))
                ' Only casts to a date type go through tsql_convert; others are left to SQLite,
                ' which ignores a length such as varchar(3) and so keeps every character where SQL
                ' Server truncates to three.
                If Not strType.ToLowerInvariant().Contains("date") Then Return Nothing
                Dim lstInner As New List(Of Token) From {New Token(TokenKind.Text, strType), New Token(TokenKind.Symbol, ",")}
                lstInner.AddRange(RewriteNamesAndFunctions(lstArgs.GetRange(0, intAs)))
                Return Wrap("tsql_convert", lstInner)
            Case "string_split"
                Dim lstParts As List(Of List(Of Token)) = SplitCommas(lstArgs)
                Dim lstInner As New List(Of Token) From {New Token(TokenKind.Text, "[""")}
                lstInner.Add(New Token(TokenKind.Symbol, "||"))
                lstInner.Add(New Token(TokenKind.Word, "replace"))
                lstInner.Add(New Token(TokenKind.Symbol, "("))
                lstInner.AddRange(RewriteNamesAndFunctions(lstParts(0)))
                lstInner.Add(New Token(TokenKind.Symbol, ","))
                lstInner.AddRange(RewriteNamesAndFunctions(lstParts(1)))
                lstInner.Add(New Token(TokenKind.Symbol, ","))
                lstInner.Add(New Token(TokenKind.Text, ""","""))
                lstInner.Add(New Token(TokenKind.Symbol, ")"))
                lstInner.Add(New Token(TokenKind.Symbol, "||"))
                lstInner.Add(New Token(TokenKind.Text, """]"))
                Return Wrap("json_each", lstInner)
        End Select
        Dim fnFunction = ctx.FindFunction(tokName.Value)
        If fnFunction Is Nothing Then Return Nothing
        ' A table-valued function of the database: its SELECT, with the arguments in place of
        ' its parameters.
        Dim lstValues As List(Of List(Of Token)) = SplitCommas(lstArgs)
        Dim lstBody As New List(Of Token) From {New Token(TokenKind.Symbol, "(")}
        For Each tok As Token In fnFunction.Item2
            Dim intParam As Integer = fnFunction.Item1.FindIndex(Function(p) p.Equals(tok.Value, StringComparison.OrdinalIgnoreCase))
            If tok.Kind = TokenKind.Variable AndAlso intParam >= 0 AndAlso intParam < lstValues.Count Then
                lstBody.Add(New Token(TokenKind.Symbol, "("))
                lstBody.AddRange(lstValues(intParam))
                lstBody.Add(New Token(TokenKind.Symbol, ")"))
            Else
                lstBody.Add(tok)
            End If
        Next
        lstBody.Add(New Token(TokenKind.Symbol, ")"))
        Return RewriteNamesAndFunctions(lstBody)
    End Function

    Private Shared Function Wrap(ByVal strFunction As String, ByVal lstInner As List(Of Token)) As List(Of Token)
        Dim lstOut As New List(Of Token) From {New Token(TokenKind.Word, strFunction), New Token(TokenKind.Symbol, "(")}
        lstOut.AddRange(lstInner)
        lstOut.Add(New Token(TokenKind.Symbol, ")"))
        Return lstOut
    End Function

    ''' <summary>
    ''' Whether the operand beside a + is text, so that the + joins text as in SQL Server: a string
    ''' literal, a variable holding text, a cast or conversion to a character type, or a text
    ''' function.
    ''' </summary>
    Private Function IsText(ByVal lstTokens As List(Of Token), ByVal intIndex As Integer, ByVal blnForward As Boolean) As Boolean
        Dim tok As Token = lstTokens(intIndex)
        If tok.Kind = TokenKind.Text Then Return True
        If tok.Kind = TokenKind.Variable Then Return ctx.IsTextVariable(tok.Value)
        Dim intOpen, intClose As Integer
        If blnForward AndAlso tok.Kind = TokenKind.Word AndAlso intIndex + 1 < lstTokens.Count AndAlso lstTokens(intIndex + 1).IsSymbol("(") Then
            intOpen = intIndex + 1
            intClose = MatchingParen(lstTokens, intOpen)
        ElseIf Not blnForward AndAlso tok.IsSymbol(")") Then
            intClose = intIndex
            Dim intDepth As Integer = 0
            intOpen = -1
            For k As Integer = intIndex To 0 Step -1
                If lstTokens(k).IsSymbol(")") Then intDepth += 1
                If lstTokens(k).IsSymbol("(") Then intDepth -= 1
                If intDepth = 0 Then intOpen = k : Exit For
            Next
            If intOpen <= 0 Then Return False
        Else
            Return False
        End If
        Dim tokFunction As Token = If(intOpen > 0, lstTokens(intOpen - 1), Nothing)
        If tokFunction Is Nothing OrElse tokFunction.Kind <> TokenKind.Word Then
            Return intClose - intOpen = 2 AndAlso IsText(lstTokens, intOpen + 1, True)
        End If
        Dim strFunction As String = tokFunction.Value.ToLowerInvariant()
        If strTextFunctions.Contains(strFunction) Then Return True
        If strFunction = "tsql_convert" Then Return lstTokens(intOpen + 1).Value.ToLowerInvariant().Contains("char")
        If strFunction = "cast" Then
            Return JoinSql(lstTokens.GetRange(intOpen, intClose - intOpen)).ToLowerInvariant() Like "* as *char*"
        End If
        Return False
    End Function
End Class
