' Part of the SQL Server stand-in: splits T-SQL text into tokens, and tokens into statements.

Public Enum TokenKind
    Word
    Variable
    Text
    Number
    Symbol
    Raw
End Enum

''' <summary>
''' One token. A Word is a name or keyword (Quoted when it came in brackets or double quotes), a
''' Variable is @name, a Text is a string literal (Value unescaped), a Raw is SQLite text that the
''' translation puts in.
''' </summary>
Public Class Token
    Public Kind As TokenKind
    Public Value As String
    Public Quoted As Boolean

    Public Sub New(ByVal kind As TokenKind, ByVal value As String, Optional ByVal quoted As Boolean = False)
        Me.Kind = kind
        Me.Value = value
        Me.Quoted = quoted
    End Sub

    ''' <summary>
    ''' An unquoted word equal, without regard to case, to one of the names.
    ''' </summary>
    Public Function IsWord(ByVal ParamArray names() As String) As Boolean
        If Kind <> TokenKind.Word OrElse Quoted Then Return False
        For Each strName As String In names
            If String.Equals(Value, strName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Function IsSymbol(ByVal strSymbol As String) As Boolean
        Return Kind = TokenKind.Symbol AndAlso Value = strSymbol
    End Function

    ''' <summary>
    ''' The token as SQLite reads it.
    ''' </summary>
    Public Function ToSql() As String
        Select Case Kind
            Case TokenKind.Word
                If Quoted Then Return """" & Value.Replace("""", """""") & """"
                Return Value
            Case TokenKind.Text
                Return "'" & Value.Replace("'", "''") & "'"
            Case TokenKind.Variable
                Return Value.ToLowerInvariant()
        End Select
        Return Value
    End Function

    Public Overrides Function ToString() As String
        Return ToSql()
    End Function
End Class

Public Module Lexer
    Private ReadOnly strTwoCharSymbols() As String = {"<=", ">=", "<>", "!=", "!<", "!>", "||", "::"}

    Private Function IsNameChar(ByVal c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "#"c OrElse c = "$"c OrElse c = "@"c
    End Function

    Public Function Tokenize(ByVal strSql As String) As List(Of Token)
        Dim lstTokens As New List(Of Token)
        Dim i As Integer = 0
        Dim n As Integer = strSql.Length
        While i < n
            Dim c As Char = strSql(i)
            Dim intStart As Integer = i
            Dim tok As Token = Nothing
            If Char.IsWhiteSpace(c) Then
                i += 1
                Continue While
            ElseIf c = "-"c AndAlso i + 1 < n AndAlso strSql(i + 1) = "-"c Then
                While i < n AndAlso strSql(i) <> vbLf : i += 1 : End While
                Continue While
            ElseIf c = "/"c AndAlso i + 1 < n AndAlso strSql(i + 1) = "*"c Then
                Dim intEnd As Integer = strSql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                ' An unclosed block comment takes the rest of the text here, where SQL Server
                ' reports a missing end comment mark.
                i = If(intEnd < 0, n, intEnd + 2)
                Continue While
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso strSql(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                tok = New Token(TokenKind.Text, ReadQuoted(strSql, i, "'"c))
            ElseIf c = "["c Then
                tok = New Token(TokenKind.Word, ReadQuoted(strSql, i, "]"c), True)
            ElseIf c = """"c Then
                tok = New Token(TokenKind.Word, ReadQuoted(strSql, i, """"c), True)
            ElseIf c = "@"c Then
                i += 1
                While i < n AndAlso IsNameChar(strSql(i)) : i += 1 : End While
                tok = New Token(TokenKind.Variable, strSql.Substring(intStart, i - intStart))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(strSql(i + 1))) Then
                While i < n AndAlso (Char.IsDigit(strSql(i)) OrElse strSql(i) = "."c) : i += 1 : End While
                If i + 1 < n AndAlso (strSql(i) = "e"c OrElse strSql(i) = "E"c) AndAlso (Char.IsDigit(strSql(i + 1)) OrElse ((strSql(i + 1) = "-"c OrElse strSql(i + 1) = "+"c) AndAlso i + 2 < n AndAlso Char.IsDigit(strSql(i + 2)))) Then
                    i += 2
                    While i < n AndAlso Char.IsDigit(strSql(i)) : i += 1 : End While
                End If
                ' A number run into a keyword ("2then") ends where the letters start.
                tok = New Token(TokenKind.Number, strSql.Substring(intStart, i - intStart))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                While i < n AndAlso IsNameChar(strSql(i)) : i += 1 : End While
                tok = New Token(TokenKind.Word, strSql.Substring(intStart, i - intStart))
            Else
                Dim strSymbol As String = c
                If i + 1 < n AndAlso strTwoCharSymbols.Contains(strSql.Substring(i, 2)) Then strSymbol = strSql.Substring(i, 2)
                i += strSymbol.Length
                tok = New Token(TokenKind.Symbol, strSymbol)
            End If
            lstTokens.Add(tok)
        End While
        Return lstTokens
    End Function

    ''' <summary>
    ''' Reads a quoted run starting at the opening character; the closing character doubled
    ''' stands for itself.
    ''' </summary>
    Private Function ReadQuoted(ByVal strSql As String, ByRef i As Integer, ByVal chClose As Char) As String
        Dim sb As New StringBuilder
        i += 1
        While i < strSql.Length
            If strSql(i) = chClose Then
                If i + 1 < strSql.Length AndAlso strSql(i + 1) = chClose Then
                    sb.Append(chClose)
                    i += 2
                    Continue While
                End If
                i += 1
                Return sb.ToString()
            End If
            sb.Append(strSql(i))
            i += 1
        End While
        Throw New TSqlException(105, "Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
    End Function

    Private ReadOnly strStatementStarts() As String = {"SELECT", "INSERT", "UPDATE", "DELETE", "DROP", "CREATE", "ALTER", "EXEC", "EXECUTE",
        "DECLARE", "SET", "IF", "ELSE", "BEGIN", "END", "RETURN", "WHILE", "PRINT", "TRUNCATE", "RESTORE", "BACKUP", "USE", "COMMIT", "ROLLBACK", "KILL"}

    ''' <summary>
    ''' Splits a batch into statements the way SQL Server reads them: semicolons are optional, so a
    ''' statement ends where a keyword that starts one stands outside parentheses (SELECT inside
    ''' INSERT or after UNION, SET inside UPDATE and END of CASE stay). CREATE PROCEDURE and CREATE
    ''' FUNCTION take the rest of the batch.
    ''' </summary>
    Public Function SplitStatements(ByVal lstTokens As List(Of Token)) As List(Of List(Of Token))
        Dim lstStatements As New List(Of List(Of Token))
        Dim lstCurrent As New List(Of Token)
        Dim intDepth As Integer = 0
        Dim intCase As Integer = 0
        Dim blnSawSet As Boolean = False
        Dim blnSawValues As Boolean = False
        Dim tokVerb As Token = Nothing
        For i As Integer = 0 To lstTokens.Count - 1
            Dim tok As Token = lstTokens(i)
            If tok.IsSymbol(";") AndAlso intDepth = 0 Then
                If lstCurrent.Count > 0 Then lstStatements.Add(lstCurrent)
                lstCurrent = New List(Of Token)
                intCase = 0 : blnSawSet = False : blnSawValues = False : tokVerb = Nothing
                Continue For
            End If
            Dim blnStart As Boolean = False
            If intDepth = 0 AndAlso lstCurrent.Count > 0 AndAlso tok.Kind = TokenKind.Word AndAlso Not tok.Quoted AndAlso
               strStatementStarts.Contains(tok.Value.ToUpperInvariant()) Then
                Dim tokFirst As Token = lstCurrent(0)
                Dim tokPrevious As Token = lstCurrent(lstCurrent.Count - 1)
                blnStart = True
                If tokFirst.IsWord("CREATE") AndAlso lstCurrent.Count > 1 AndAlso lstCurrent(1).IsWord("PROC", "PROCEDURE", "FUNCTION", "VIEW", "TRIGGER") Then
                    blnStart = False
                ElseIf tok.IsWord("END") AndAlso intCase > 0 Then
                    blnStart = False
                ElseIf tok.IsWord("ELSE") AndAlso intCase > 0 Then
                    blnStart = False
                ElseIf tok.IsWord("SELECT") AndAlso (tokPrevious.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT") OrElse (tokVerb.IsWord("INSERT") AndAlso Not blnSawValues)) Then
                    blnStart = False
                ElseIf tok.IsWord("SET") AndAlso tokFirst.IsWord("UPDATE") AndAlso Not blnSawSet Then
                    blnStart = False
                ElseIf tokFirst.IsWord("WITH") AndAlso tokVerb Is tokFirst AndAlso tok.IsWord("SELECT", "INSERT", "UPDATE", "DELETE") Then
                    ' The statement that a common table expression leads into.
                    blnStart = False
                    tokVerb = tok
                End If
            End If
            If blnStart Then
                lstStatements.Add(lstCurrent)
                lstCurrent = New List(Of Token)
                intCase = 0 : blnSawSet = False : blnSawValues = False : tokVerb = Nothing
            End If
            If tokVerb Is Nothing Then tokVerb = tok
            If tok.IsSymbol("(") Then intDepth += 1
            If tok.IsSymbol(")") Then intDepth -= 1
            If tok.IsWord("CASE") Then intCase += 1
            If tok.IsWord("END") AndAlso intCase > 0 Then intCase -= 1
            If tok.IsWord("SET") Then blnSawSet = True
            If tok.IsWord("VALUES") Then blnSawValues = True
            lstCurrent.Add(tok)
        Next
        If lstCurrent.Count > 0 Then lstStatements.Add(lstCurrent)
        Return lstStatements
    End Function

    ''' <summary>
    ''' The index of the parenthesis that closes the one at intOpen.
    ''' </summary>
    Public Function MatchingParen(ByVal lstTokens As List(Of Token), ByVal intOpen As Integer) As Integer
        Dim intDepth As Integer = 0
        For i As Integer = intOpen To lstTokens.Count - 1
            If lstTokens(i).IsSymbol("(") Then intDepth += 1
            If lstTokens(i).IsSymbol(")") Then
                intDepth -= 1
                If intDepth = 0 Then Return i
            End If
        Next
        Throw New TSqlException(102, "Incorrect syntax: a parenthesis is not closed.")
    End Function

    ''' <summary>
    ''' Splits tokens at the commas that stand outside parentheses.
    ''' </summary>
    Public Function SplitCommas(ByVal lstTokens As List(Of Token)) As List(Of List(Of Token))
        Dim lstParts As New List(Of List(Of Token))
        Dim lstCurrent As New List(Of Token)
        Dim intDepth As Integer = 0
        For Each tok As Token In lstTokens
            If tok.IsSymbol("(") Then intDepth += 1
            If tok.IsSymbol(")") Then intDepth -= 1
            If tok.IsSymbol(",") AndAlso intDepth = 0 Then
                lstParts.Add(lstCurrent)
                lstCurrent = New List(Of Token)
            Else
                lstCurrent.Add(tok)
            End If
        Next
        If lstCurrent.Count > 0 OrElse lstParts.Count > 0 Then lstParts.Add(lstCurrent)
        Return lstParts
    End Function

    Public Function JoinSql(ByVal lstTokens As IEnumerable(Of Token)) As String
        Dim sb As New StringBuilder
        Dim tokPrevious As Token = Nothing
        For Each tok As Token In lstTokens
            If tokPrevious IsNot Nothing AndAlso Not tok.IsSymbol(".") AndAlso Not tokPrevious.IsSymbol(".") Then sb.Append(" "c)
            sb.Append(tok.ToSql())
            tokPrevious = tok
        Next
        Return sb.ToString()
    End Function
End Module

''' <summary>
''' A failure reported to the client as a SQL Server error with its number.
''' </summary>
Public Class TSqlException
    Inherits Exception
    Public ReadOnly Number As Integer
    Public ReadOnly Severity As Byte

    Public Sub New(ByVal intNumber As Integer, ByVal strMessage As String, Optional ByVal bytSeverity As Byte = 16)
        MyBase.New(strMessage)
        Number = intNumber
        Severity = bytSeverity
    End Sub
End Class
