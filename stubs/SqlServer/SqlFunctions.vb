' Part of the SQL Server stand-in: SQL Server's datetime values and built-in functions on SQLite.

''' <summary>
''' Datetimes are stored as text in one sortable form, so that SQLite compares them as SQL Server
''' compares datetimes. Text in the forms the program writes is read as a datetime.
''' </summary>
Public Module DateTimes
    Public Const StoredFormat As String = "yyyy-MM-dd HH:mm:ss.fff"

    Private ReadOnly strFormats() As String = {
        "yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFF",
        "yyyy/M/d H:m:s", "yyyy/M/d H:m", "yyyy/M/d",
        "yyyy-MMM-dd HH:mm:ss", "yyyy-MMM-d H:m:s", "yyyy-MMM-dd",
        "dd-MMM-yyyy HH:mm:ss", "d-MMM-yyyy H:m:s", "dd-MMM-yyyy", "d-MMM-yyyy",
        "MM/dd/yyyy", "M/d/yyyy", "M/d/yyyy H:mm:ss", "M/d/yyyy h:mm:ss tt", "MMM d yyyy h:mmtt"}

    Public Function TryRead(ByVal objValue As Object, ByRef dtValue As DateTime) As Boolean
        If TypeOf objValue Is DateTime Then
            dtValue = CType(objValue, DateTime)
            Return True
        End If
        Dim strValue As String = TryCast(objValue, String)
        If strValue Is Nothing Then Return False
        strValue = strValue.Trim()
        If strValue.Length < 6 OrElse Not Char.IsDigit(strValue(0)) AndAlso Not Char.IsLetter(strValue(0)) Then Return False
        Return DateTime.TryParseExact(strValue, strFormats, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, dtValue)
    End Function

    ''' <summary>
    ''' The stored form of a value that reads as a datetime; any other value as it is.
    ''' </summary>
    Public Function Normalize(ByVal objValue As Object) As Object
        Dim dtValue As DateTime
        If TryRead(objValue, dtValue) Then Return dtValue.ToString(StoredFormat, CultureInfo.InvariantCulture)
        Return objValue
    End Function
End Module

Public Module SqlFunctions
    ''' <summary>
    ''' Gives a SQLite connection the SQL Server functions the translated SQL calls.
    ''' </summary>
    Public Sub Register(ByVal conn As SqliteConnection)
        conn.CreateFunction("getdate", Function() DateTime.Now.ToString(StoredFormat, CultureInfo.InvariantCulture), False)
        conn.CreateFunction(Of Object, Object)("tsql_datetime", Function(v) Normalize(v), True)
        ' A negative length gives an empty string here through Math.Max in Left and Right, where
        ' SQL Server's LEFT and RIGHT raise an invalid length error.
        conn.CreateFunction(Of Object, Object, Object)("left", Function(s, n) If(s Is Nothing OrElse n Is Nothing, Nothing, Left(CStr(s), CInt(n))), True)
        conn.CreateFunction(Of Object, Object, Object)("right", Function(s, n) If(s Is Nothing OrElse n Is Nothing, Nothing, Right(CStr(s), CInt(n))), True)
        conn.CreateFunction(Of Object, Object)("len", Function(s) If(s Is Nothing, Nothing, CObj(CStr(s).TrimEnd(" "c).Length)), True)
        conn.CreateFunction("charindex", Function(args As Object()) CharIndex(args), True)
        conn.CreateFunction("tsql_convert", Function(args As Object()) ConvertTo(CStr(args(0)), args(1), If(args.Length > 2, args(2), Nothing)), True)
        ' OBJECT_ID gives the lowercased bare name for any non-null argument, where SQL Server
        ' gives an integer id, or NULL for a missing object.
        conn.CreateFunction(Of Object, Object)("object_id", Function(s) If(s Is Nothing, Nothing, CObj(ObjectName(CStr(s)).ToLowerInvariant())), True)
    End Sub

    Private Function Left(ByVal s As String, ByVal n As Integer) As String
        Return If(n >= s.Length, s, s.Substring(0, Math.Max(n, 0)))
    End Function

    Private Function Right(ByVal s As String, ByVal n As Integer) As String
        Return If(n >= s.Length, s, s.Substring(s.Length - Math.Max(n, 0)))
    End Function

    Private Function CharIndex(ByVal args As Object()) As Object
        If args(0) Is Nothing OrElse args(1) Is Nothing Then Return Nothing
        Dim intStart As Integer = If(args.Length > 2 AndAlso args(2) IsNot Nothing, Math.Max(CInt(args(2)) - 1, 0), 0)
        Dim strIn As String = CStr(args(1))
        If intStart > strIn.Length Then Return 0
        Return strIn.IndexOf(CStr(args(0)), intStart, StringComparison.OrdinalIgnoreCase) + 1
    End Function

    ''' <summary>
    ''' The last part of a name such as [dbo].[X], without brackets.
    ''' </summary>
    Public Function ObjectName(ByVal strName As String) As String
        Dim strLast As String = strName.Split("."c).Last()
        Return strLast.Trim().TrimStart("["c).TrimEnd("]"c)
    End Function

    ''' <summary>
    ''' CONVERT and CAST to the type named, with the date styles of CONVERT.
    ''' </summary>
    Public Function ConvertTo(ByVal strType As String, ByVal objValue As Object, ByVal objStyle As Object) As Object
        If objValue Is Nothing Then Return Nothing
        Dim strBase As String = strType.ToLowerInvariant()
        Dim intLength As Integer = -1
        If strBase.Contains("(") Then
            Dim strSize As String = strBase.Substring(strBase.IndexOf("("c) + 1).TrimEnd(")"c).Split(","c)(0).Trim()
            Integer.TryParse(strSize, intLength)
            strBase = strBase.Substring(0, strBase.IndexOf("("c)).Trim()
        End If
        Dim dtValue As DateTime
        Select Case strBase
            ' DATE keeps the time in the stored text, unlike SQL Server's date type, which drops
            ' it.
            Case "datetime", "date", "smalldatetime", "datetime2"
                If TryRead(objValue, dtValue) Then Return dtValue.ToString(StoredFormat, CultureInfo.InvariantCulture)
                Throw New TSqlException(241, "Conversion failed when converting date and/or time from character string.")
            Case "int", "bigint", "smallint", "tinyint"
                ' Text such as '2.7' converts here by truncation, with no range check for smallint
                ' or tinyint, where SQL Server raises a conversion or overflow error.
                Return CLng(Math.Truncate(CDbl(objValue)))
            Case "float", "real", "decimal", "numeric", "money"
                ' These come back as Double, so the exact scale that SQL Server keeps is lost.
                Return CDbl(objValue)
            Case "bit"
                Dim blnValue As Boolean
                If TypeOf objValue Is String AndAlso Boolean.TryParse(CStr(objValue), blnValue) Then Return If(blnValue, 1L, 0L)
                Return If(CDbl(objValue) <> 0, 1L, 0L)
        End Select
        Dim strText As String
        If objStyle IsNot Nothing AndAlso TypeOf objValue Is String AndAlso TryRead(objValue, dtValue) Then
            Select Case CInt(objStyle)
                Case 101 : strText = dtValue.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
                Case 103 : strText = dtValue.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                Case 105 : strText = dtValue.ToString("dd-MM-yyyy", CultureInfo.InvariantCulture)
                Case 106 : strText = dtValue.ToString("dd MMM yyyy", CultureInfo.InvariantCulture)
                Case 108 : strText = dtValue.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
                Case 112 : strText = dtValue.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
                Case 120 : strText = dtValue.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
                Case Else : strText = dtValue.ToString(StoredFormat, CultureInfo.InvariantCulture)
            End Select
        ElseIf TypeOf objValue Is Double Then
            strText = CDbl(objValue).ToString(CultureInfo.InvariantCulture)
        Else
            strText = System.Convert.ToString(objValue, CultureInfo.InvariantCulture)
        End If
        If intLength > 0 AndAlso strText.Length > intLength Then strText = strText.Substring(0, intLength)
        Return strText
    End Function
End Module
