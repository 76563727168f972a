' Part of the SQL Server stand-in: the tokens of the Tabular Data Stream protocol (MS-TDS) that it
' reads and writes.

Public Enum ColumnType
    Int4
    Int8
    Bit
    Float
    DateTime
    NVarChar
    VarChar
End Enum

''' <summary>
''' A value with the TDS type it came in, so that output parameters go back in the same type.
''' </summary>
Public Class TypedValue
    Public Type As ColumnType
    Public MaxLength As Integer
    Public Value As Object
End Class

Public Module TdsConst
    Public Const DoneFinal As UShort = &H0
    Public Const DoneMore As UShort = &H1
    Public Const DoneError As UShort = &H2
    Public Const DoneCount As UShort = &H10
    Public Const DoneAttention As UShort = &H20
    Public Const TokenDone As Byte = &HFD
    Public Const TokenDoneProc As Byte = &HFE
    Public Const TokenDoneInProc As Byte = &HFF
    ''' <summary>SQL_Latin1_General_CP1_CI_AS</summary>
    Public ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}
    Public ReadOnly BaseDate As New DateTime(1900, 1, 1)
End Module

''' <summary>
''' Collects the token stream of one response.
''' </summary>
Public Class TdsWriter
    Private ReadOnly ms As New MemoryStream
    Private ReadOnly bw As New BinaryWriter(ms, Encoding.Unicode)

    Public Function ToArray() As Byte()
        bw.Flush()
        Return ms.ToArray()
    End Function

    Public Sub WriteByte(ByVal b As Byte)
        bw.Write(b)
    End Sub

    Public Sub WriteBytes(ByVal b() As Byte)
        bw.Write(b)
    End Sub

    Public Sub WriteInt(ByVal n As Integer)
        bw.Write(n)
    End Sub

    Public Sub WriteBVarChar(ByVal s As String)
        bw.Write(CByte(s.Length))
        bw.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub WriteUsVarChar(ByVal s As String)
        bw.Write(CUShort(s.Length))
        bw.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>
    ''' A token whose body starts with its length in two bytes.
    ''' </summary>
    Public Sub WriteWithLength(ByVal bytToken As Byte, ByVal actBody As Action(Of TdsWriter))
        Dim twBody As New TdsWriter
        actBody(twBody)
        Dim b() As Byte = twBody.ToArray()
        bw.Write(bytToken)
        bw.Write(CUShort(b.Length))
        bw.Write(b)
    End Sub

    Public Sub WriteEnvChange(ByVal bytType As Byte, ByVal strNew As String, ByVal strOld As String)
        WriteWithLength(&HE3, Sub(t)
                                  t.WriteByte(bytType)
                                  t.WriteBVarChar(strNew)
                                  t.WriteBVarChar(strOld)
                              End Sub)
    End Sub

    Public Sub WriteEnvChangeBytes(ByVal bytType As Byte, ByVal bytNew() As Byte, ByVal bytOld() As Byte)
        WriteWithLength(&HE3, Sub(t)
                                  t.WriteByte(bytType)
                                  t.WriteByte(CByte(bytNew.Length))
                                  t.WriteBytes(bytNew)
                                  t.WriteByte(CByte(bytOld.Length))
                                  t.WriteBytes(bytOld)
                              End Sub)
    End Sub

    ''' <summary>
    ''' An ERROR token (severity above 10) or an INFO token.
    ''' </summary>
    Public Sub WriteMessage(ByVal intNumber As Integer, ByVal bytSeverity As Byte, ByVal strMessage As String, Optional ByVal strProcedure As String = "")
        ' State and line number are always 1 and the server name is fixed, where SQL Server sends
        ' the real state, line and server name.
        WriteWithLength(If(bytSeverity > 10, CByte(&HAA), CByte(&HAB)), Sub(t)
                                                                            t.WriteInt(intNumber)
                                                                            t.WriteByte(1)
                                                                            t.WriteByte(bytSeverity)
                                                                            t.WriteUsVarChar(If(strMessage.Length > 4000, strMessage.Substring(0, 4000), strMessage))
                                                                            t.WriteBVarChar("SQLSTANDIN")
                                                                            t.WriteBVarChar(strProcedure)
                                                                            t.WriteInt(1)
                                                                        End Sub)
    End Sub

    Public Sub WriteDone(ByVal bytToken As Byte, ByVal intStatus As Integer, ByVal intCommand As Integer, ByVal lngCount As Long)
        bw.Write(bytToken)
        bw.Write(CUShort(intStatus))
        bw.Write(CUShort(intCommand))
        bw.Write(lngCount)
    End Sub

    Public Sub WriteTypeInfo(ByVal ctType As ColumnType, ByVal intMaxLength As Integer)
        Select Case ctType
            Case ColumnType.Int4 : bw.Write(CByte(&H26)) : bw.Write(CByte(4))
            Case ColumnType.Int8 : bw.Write(CByte(&H26)) : bw.Write(CByte(8))
            Case ColumnType.Bit : bw.Write(CByte(&H68)) : bw.Write(CByte(1))
            Case ColumnType.Float : bw.Write(CByte(&H6D)) : bw.Write(CByte(8))
            Case ColumnType.DateTime : bw.Write(CByte(&H6F)) : bw.Write(CByte(8))
            Case ColumnType.VarChar
                bw.Write(CByte(&HA7)) : bw.Write(CUShort(intMaxLength)) : bw.Write(Collation)
            Case Else
                bw.Write(CByte(&HE7)) : bw.Write(CUShort(intMaxLength)) : bw.Write(Collation)
        End Select
    End Sub

    ''' <summary>
    ''' A value in the given type; NULL and values that do not convert go as NULL. Character
    ''' types with the largest length, 0xFFFF, go in PLP chunks.
    ''' </summary>
    Public Sub WriteValue(ByVal ctType As ColumnType, ByVal intMaxLength As Integer, ByVal objValue As Object)
        If TypeOf objValue Is DBNull Then objValue = Nothing
        Select Case ctType
            Case ColumnType.Int4, ColumnType.Int8, ColumnType.Bit, ColumnType.Float
                Dim dblValue As Double
                If objValue Is Nothing OrElse Not TryNumber(objValue, dblValue) Then
                    bw.Write(CByte(0))
                ElseIf ctType = ColumnType.Int4 Then
                    bw.Write(CByte(4)) : bw.Write(CInt(Math.Truncate(dblValue)))
                ElseIf ctType = ColumnType.Int8 Then
                    bw.Write(CByte(8)) : bw.Write(If(TypeOf objValue Is Long, CLng(objValue), CLng(Math.Truncate(dblValue))))
                ElseIf ctType = ColumnType.Bit Then
                    bw.Write(CByte(1)) : bw.Write(CByte(If(dblValue <> 0, 1, 0)))
                Else
                    bw.Write(CByte(8)) : bw.Write(dblValue)
                End If
            Case ColumnType.DateTime
                Dim dtValue As DateTime
                If objValue Is Nothing OrElse Not TryRead(objValue, dtValue) Then
                    bw.Write(CByte(0))
                Else
                    bw.Write(CByte(8))
                    bw.Write(CInt((dtValue.Date - BaseDate).TotalDays))
                    bw.Write(CUInt(Math.Round(dtValue.TimeOfDay.TotalMilliseconds * 0.3)))
                End If
            Case Else
                ' Encoding.Latin1 is ISO-8859-1, not the code page 1252 that
                ' SQL_Latin1_General_CP1 uses, so characters such as the euro sign come out
                ' differently from SQL Server.
                Dim encText As Encoding = If(ctType = ColumnType.VarChar, Encoding.Latin1, Encoding.Unicode)
                Dim strValue As String = Nothing
                If objValue IsNot Nothing Then strValue = If(TypeOf objValue Is Double, CDbl(objValue).ToString(CultureInfo.InvariantCulture), Convert.ToString(objValue, CultureInfo.InvariantCulture))
                If intMaxLength = &HFFFF Then
                    If strValue Is Nothing Then
                        bw.Write(ULong.MaxValue)
                    Else
                        Dim b() As Byte = encText.GetBytes(strValue)
                        bw.Write(CULng(b.Length))
                        If b.Length > 0 Then bw.Write(b.Length) : bw.Write(b)
                        bw.Write(0)
                    End If
                ElseIf strValue Is Nothing Then
                    bw.Write(UShort.MaxValue)
                Else
                    Dim b() As Byte = encText.GetBytes(strValue)
                    If b.Length > intMaxLength Then ReDim Preserve b(intMaxLength - 1)
                    bw.Write(CUShort(b.Length)) : bw.Write(b)
                End If
        End Select
    End Sub

    Private Shared Function TryNumber(ByVal objValue As Object, ByRef dblValue As Double) As Boolean
        If TypeOf objValue Is Long OrElse TypeOf objValue Is Integer OrElse TypeOf objValue Is Double Then
            dblValue = CDbl(objValue)
            Return True
        End If
        Dim strValue As String = Convert.ToString(objValue, CultureInfo.InvariantCulture)
        Dim blnValue As Boolean
        If Boolean.TryParse(strValue, blnValue) Then
            dblValue = If(blnValue, 1, 0)
            Return True
        End If
        Return Double.TryParse(strValue, NumberStyles.Float, CultureInfo.InvariantCulture, dblValue)
    End Function

    ''' <summary>
    ''' COLMETADATA, one ROW a row, then DONE (DONEINPROC inside a procedure).
    ''' </summary>
    Public Sub WriteRowset(ByVal lstNames As List(Of String), ByVal lstTypes As List(Of ColumnType), ByVal lstLengths As List(Of Integer), ByVal lstRows As List(Of Object()), ByVal bytDone As Byte)
        bw.Write(CByte(&H81))
        bw.Write(CUShort(lstNames.Count))
        For k As Integer = 0 To lstNames.Count - 1
            ' Every column gets user type 0 and the nullable flag only, where SQL Server sends
            ' each column's own nullability and other flags.
            bw.Write(0)
            bw.Write(CUShort(&H1))
            WriteTypeInfo(lstTypes(k), lstLengths(k))
            WriteBVarChar(lstNames(k))
        Next
        For Each objRow As Object() In lstRows
            bw.Write(CByte(&HD1))
            For k As Integer = 0 To lstNames.Count - 1
                WriteValue(lstTypes(k), lstLengths(k), objRow(k))
            Next
        Next
        WriteDone(bytDone, DoneMore Or DoneCount, &HC1, lstRows.Count)
    End Sub

    Public Sub WriteReturnValue(ByVal intOrdinal As Integer, ByVal strName As String, ByVal tvValue As TypedValue)
        bw.Write(CByte(&HAC))
        bw.Write(CUShort(intOrdinal))
        WriteBVarChar(strName)
        bw.Write(CByte(1))
        bw.Write(0)
        bw.Write(CUShort(&H1))
        WriteTypeInfo(tvValue.Type, tvValue.MaxLength)
        WriteValue(tvValue.Type, tvValue.MaxLength, tvValue.Value)
    End Sub
End Class

''' <summary>
''' Reads the payload of one client message.
''' </summary>
Public Class TdsReader
    Private ReadOnly bytData() As Byte
    Public Position As Integer

    Public Sub New(ByVal data() As Byte, Optional ByVal intStart As Integer = 0)
        bytData = data
        Position = intStart
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Position >= bytData.Length
        End Get
    End Property

    Public Function ReadByte() As Byte
        Position += 1
        Return bytData(Position - 1)
    End Function

    Public Function ReadUShort() As Integer
        Position += 2
        Return BitConverter.ToUInt16(bytData, Position - 2)
    End Function

    Public Function ReadInt() As Integer
        Position += 4
        Return BitConverter.ToInt32(bytData, Position - 4)
    End Function

    Public Function ReadBytes(ByVal intCount As Integer) As Byte()
        Dim b(intCount - 1) As Byte
        Array.Copy(bytData, Position, b, 0, intCount)
        Position += intCount
        Return b
    End Function

    Public Function ReadUnicode(ByVal intChars As Integer) As String
        Dim s As String = Encoding.Unicode.GetString(bytData, Position, intChars * 2)
        Position += intChars * 2
        Return s
    End Function

    ''' <summary>
    ''' Skips ALL_HEADERS, which SQL batches, RPC and transaction requests start with.
    ''' </summary>
    Public Sub SkipAllHeaders()
        ' The headers are skipped unread, so a transaction descriptor or trace header from the
        ' client has no effect here, unlike on SQL Server.
        Dim intTotal As Integer = BitConverter.ToInt32(bytData, Position)
        Position += intTotal
    End Sub

    ''' <summary>
    ''' One RPC parameter value: TYPE_INFO, then the value.
    ''' </summary>
    Public Function ReadTypedValue() As TypedValue
        Dim tv As New TypedValue
        Dim bytType As Byte = ReadByte()
        Select Case bytType
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24
                Dim intTypeLength As Integer = ReadByte()
                Dim intLength As Integer = ReadByte()
                Select Case bytType
                    Case &H26 : tv.Type = If(intTypeLength = 8, ColumnType.Int8, ColumnType.Int4)
                    Case &H68 : tv.Type = ColumnType.Bit
                    Case &H6D, &H6E : tv.Type = ColumnType.Float
                    Case &H6F : tv.Type = ColumnType.DateTime
                    ' A uniqueidentifier parameter becomes text typed as NVarChar, so as an output
                    ' parameter it goes back as nvarchar, not as the uniqueidentifier SQL Server
                    ' would send.
                    Case Else : tv.Type = ColumnType.NVarChar : tv.MaxLength = 72
                End Select
                If intLength = 0 Then Return tv
                Dim b() As Byte = ReadBytes(intLength)
                Select Case bytType
                    Case &H26 : tv.Value = If(intLength = 1, CLng(b(0)), If(intLength = 2, CLng(BitConverter.ToInt16(b, 0)), If(intLength = 4, CLng(BitConverter.ToInt32(b, 0)), BitConverter.ToInt64(b, 0))))
                    Case &H68 : tv.Value = CLng(b(0))
                    Case &H6D : tv.Value = If(intLength = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6E : tv.Value = If(intLength = 4, BitConverter.ToInt32(b, 0) / 10000.0, ((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000.0)
                    Case &H6F
                        Dim dtValue As DateTime
                        If intLength = 4 Then
                            dtValue = BaseDate.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                        Else
                            dtValue = BaseDate.AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3))
                        End If
                        tv.Value = dtValue.ToString(StoredFormat, CultureInfo.InvariantCulture)
                    Case Else : tv.Value = New Guid(b).ToString()
                End Select
            Case &H6A, &H6C
                ReadByte()
                ReadByte()
                Dim intScale As Integer = ReadByte()
                ' DECIMAL and NUMERIC parameters become Double, so values past about 15
                ' significant digits lose the exactness SQL Server keeps.
                tv.Type = ColumnType.Float
                Dim intLength As Integer = ReadByte()
                If intLength = 0 Then Return tv
                Dim intSign As Integer = ReadByte()
                Dim b() As Byte = ReadBytes(intLength - 1)
                Dim bigValue As New Numerics.BigInteger(b.Concat({CByte(0)}).ToArray())
                tv.Value = CDbl(bigValue) / Math.Pow(10, intScale) * If(intSign = 1, 1, -1)
            Case &HE7, &HA7, &HEF, &HAF
                tv.Type = If(bytType = &HE7 OrElse bytType = &HEF, ColumnType.NVarChar, ColumnType.VarChar)
                tv.MaxLength = ReadUShort()
                ReadBytes(5)
                ' Latin1 stands in for code page 1252 here too, so bytes 0x80 to 0x9F decode
                ' differently than on SQL Server.
                Dim encText As Encoding = If(tv.Type = ColumnType.NVarChar, Encoding.Unicode, Encoding.Latin1)
                If tv.MaxLength = &HFFFF Then
                    Dim lngTotal As Long = BitConverter.ToInt64(bytData, Position)
                    Position += 8
                    If lngTotal = -1 Then Return tv
                    Dim msValue As New MemoryStream
                    Do
                        Dim intChunk As Integer = ReadInt()
                        If intChunk = 0 Then Exit Do
                        msValue.Write(ReadBytes(intChunk), 0, intChunk)
                    Loop
                    tv.Value = encText.GetString(msValue.ToArray())
                Else
                    Dim intLength As Integer = ReadUShort()
                    If intLength = &HFFFF Then Return tv
                    tv.Value = encText.GetString(ReadBytes(intLength))
                End If
            Case &H63, &H23
                tv.Type = ColumnType.NVarChar
                tv.MaxLength = &HFFFF
                ReadInt()
                ReadBytes(5)
                Dim intLength As Integer = ReadInt()
                If intLength = -1 Then Return tv
                tv.Value = If(bytType = &H63, Encoding.Unicode, Encoding.Latin1).GetString(ReadBytes(intLength))
            Case Else
                Throw New TSqlException(8009, "The parameter type &H" & Hex(bytType) & " is not supported here.")
        End Select
        Return tv
    End Function
End Class
