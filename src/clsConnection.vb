' Calls stored procedures for a Windows Forms app by finding each procedure's parameters at run
' time and filling them from the form. GetDataSet, both ExecuteUpdateData overloads,
' ChangePassword and UserLoginCheck each first run SysObjects_ListData with the procedure name.
' They read its rows once to count them, then read them again to add one SqlParameter per row,
' typed through GetSqlDbType. Input values come from a session variable for names with an "sss"
' prefix, otherwise from the form control whose name is the parameter name without "@", or, in the
' grid overload, from cells of each DataGridView row. Output parameters are read back after
' execution into return values, a ByRef message or global login variables.
Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' One instance keeps the last cast list items and the last dataset between calls, so state carries
''' from one procedure call to the next.
''' </summary>
Public Class clsConnection
    ''' <summary>
    ''' Set whenever a ComboBox or ListBox item is cast while binding parameters, and it keeps the
    ''' last such item after the call returns.
    ''' </summary>
    Private mList As clsMyList
    ''' <summary>
    ''' Set only in GetDataSet, for combo parameters whose name contains "cmbActionMode".
    ''' </summary>
    Private mListText As clsMyListText

    ''' <summary>
    ''' Replaced by each GetDataSet call and returned to its caller.
    ''' </summary>
    Private MyDataSet As DataSet
    Private MyDataTable As DataTable
    ''' <summary>
    ''' Created for each GetDataSet call around the built command, and disposed after Fill.
    ''' </summary>
    Private MyDataAdapter As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Tests connectivity by opening and at once closing a new connection built from the shared
    ''' strConnectionString. Any error, such as an unreachable server or a rejected login, jumps to
    ''' L0 and yields False.
    ''' </summary>
    Public Function OpenDBConnection() As Boolean
        On Error GoTo L0
        Dim myConn As New SqlClient.SqlConnection(strConnectionString)

        myConn.Open()
        myConn.Close()
        Return True
' Reached only through the error handler, since the success path returns before it.
L0:
        Return False
    End Function

    ''' <summary>
    ''' Runs ProcedureName as a query and returns its result sets, binding inputs from the controls
    ''' under MeForm. DBConn must already be open, because the metadata readers run on it directly.
    ''' </summary>
    Public Function GetDataSet(ByVal ProcedureName As String, ByVal MeForm As Control, ByVal DBConn As SqlClient.SqlConnection) As DataSet
        Dim ObjParameter As SqlClient.SqlParameter
        Dim ObjCommand As SqlClient.SqlCommand
        Dim ObjParaCommand As SqlClient.SqlCommand
        Dim RS As SqlClient.SqlDataReader
        Dim lParaIndex As Integer = 0

        Dim lParaName As String = ""
        Dim lParaType As String = ""
        Dim lParaMaxlength As Integer = 0
        Dim lParaPrecision As Integer = 0
        Dim lParaIsOut As Boolean = False
        Dim lParaInput As String = ""
        Dim lSQLCommand As String


        Dim strRecord As Long = 0

        Dim foundComponent As Control
        MyDataSet = Nothing

        ' SysObjects_ListData is expected to return one row per parameter of the named procedure,
        ' with the columns Parameter_Name, Parameter_Type, max_length, precision and is_output
        ' read below. A null name is sent as an empty string.
        lSQLCommand = "Execute SysObjects_ListData @ProcName"
        ObjParaCommand = New SqlClient.SqlCommand(lSQLCommand, DBConn)
        ObjParaCommand.Parameters.AddWithValue("@ProcName", If(ProcedureName, ""))
        ' The first pass only counts rows and adds one "?," per parameter, so three parameters
        ' give "?,?,?,".
        RS = ObjParaCommand.ExecuteReader()
        If RS.HasRows Then
            Do While RS.Read
                lParaIndex = lParaIndex + 1
                lParaInput = lParaInput & "?,"
            Loop
        End If
        ' A data reader is forward-only and the connection holds one open reader at a time, so
        ' this one is closed and the query is run again for the binding pass.
        RS.Close()
        ObjParaCommand.Dispose()

        ObjParaCommand = New SqlClient.SqlCommand(lSQLCommand, DBConn)
        ObjParaCommand.Parameters.AddWithValue("@ProcName", If(ProcedureName, ""))
        RS = ObjParaCommand.ExecuteReader()
        ' A procedure that has no parameter rows is never run here, and the method returns
        ' Nothing.
        If RS.HasRows Then
            Try
                ' Drops the trailing comma, so "?,?,?," becomes "?,?,?".
                lParaInput = Left(lParaInput, lParaInput.Length - 1)
                ObjCommand = New SqlClient.SqlCommand(ProcedureName, DBConn)

                Do While RS.Read
                    ' Parameter_Name includes the leading "@", and both the prefix check and the
                    ' control lookup below depend on that.
                    lParaName = RS("Parameter_Name").ToString
                    lParaType = RS("Parameter_Type").ToString
                    ' max_length and precision arrive as text, and precision depends on implicit
                    ' conversion of that string to Integer. A non-numeric value throws into the
                    ' Catch below.
                    lParaMaxlength = Convert.ToInt32(RS("max_length").ToString)
                    lParaPrecision = RS("precision").ToString
                    ' is_output must read as "True" or "False", which is what a bit column's
                    ' ToString gives. Other text makes Convert.ToBoolean throw.
                    lParaIsOut = Convert.ToBoolean(RS("is_output").ToString)

                    ' A row with max_length 50 and precision 0 gets a parameter of size 50. A row
                    ' with precision 10 gets no size, so its length is left to the type.
                    If lParaMaxlength > 0 And lParaPrecision = 0 Then
                        ObjParameter = ObjCommand.Parameters.Add(lParaName, GetSqlDbType(lParaType), lParaMaxlength)
                    Else
                        ObjParameter = ObjCommand.Parameters.Add(lParaName, GetSqlDbType(lParaType))
                    End If

                    ' Output parameters get a placeholder value: an empty string when precision is
                    ' 0 and zero otherwise.
                    If lParaIsOut Then
                        ObjParameter.Direction = ParameterDirection.Output
                        If lParaPrecision = 0 Then
                            ObjParameter.Value = ""
                        Else
                            ObjParameter.Value = 0
                        End If
                    Else
                        ' Substring(1, 3) skips the "@", so "@sssUserId" gives "sss" and reads
                        ' GetVariableValue("UserId"), and Continue Do skips the control lookup. A
                        ' name shorter than four characters throws here into the Catch.
                        If lParaName.Substring(1, 3).ToLower = "sss" Then
                            ObjParameter.Value = GetVariableValue(lParaName.Substring(4)).ToString()
                            Continue Do
                        End If

                        ' "@txtName" looks for a control named "txtName" under MeForm. When none
                        ' is found, the parameter is left with no value.
                        foundComponent = FindAllControl(MeForm, lParaName.Replace("@", ""))

                        If foundComponent Is Nothing Then
                        Else
                            ' Text is the fallback for control types not matched below, and each
                            ' matched type overwrites it.
                            ObjParameter.Value = foundComponent.Text
                            If TypeOf foundComponent Is TextBox Then
                                ObjParameter.Value = CType(foundComponent, TextBox).Text
                            ElseIf TypeOf foundComponent Is ComboBox Then
                                ' Zero is sent when the combo is empty or has no selection.
                                ObjParameter.Value = 0
                                With CType(foundComponent, ComboBox)
                                    If .Items.Count > 0 Then
                                        If .SelectedIndex >= 0 Then
                                            ' Plain string items are sent as they are. Other items
                                            ' are cast to clsMyList or clsMyListText, and an item
                                            ' of any other type makes CType throw into the Catch.
                                            If .Items(.SelectedIndex).GetType().Name = "String" Then
                                                ObjParameter.Value = .Items(.SelectedIndex)
                                            Else
                                                If Not lParaName.Contains("cmbActionMode") Then
                                                    mList = CType(.Items(.SelectedIndex), clsMyList)
                                                    ' For these names the value is the item's default
                                                    ' member called with an empty string, rather than
                                                    ' ItemData.
                                                    If lParaName.Contains("EquipmentName") Or lParaName.Contains("qsrUserName") Or lParaName.Contains("cmbDeviceType") Then
                                                        ObjParameter.Value = mList("")
                                                    Else
                                                        ObjParameter.Value = mList.ItemData
                                                    End If
                                                Else
                                                    mListText = CType(.Items(.SelectedIndex), clsMyListText)
                                                    ObjParameter.Value = mListText.ItemData
                                                End If
                                            End If
                                        End If
                                    End If
                                End With
                            ElseIf TypeOf foundComponent Is CheckBox Then
                                ' CheckBox and RadioButton states are sent as Boolean values.
                                ObjParameter.Value = CType(foundComponent, CheckBox).Checked
                            ElseIf TypeOf foundComponent Is DateTimePicker Then
                                ' Dates here pass through TranslateDateTime, while the other
                                ' methods use TranslateDate.
                                ObjParameter.Value = TranslateDateTime(CType(foundComponent, DateTimePicker).Value)
                            ElseIf TypeOf foundComponent Is RadioButton Then
                                ObjParameter.Value = CType(foundComponent, RadioButton).Checked
                            ElseIf TypeOf foundComponent Is ListBox Then
                                With CType(foundComponent, ListBox)
                                    ' With no selection SelectedIndex is -1, and the indexer
                                    ' throws into the Catch.
                                    mList = CType(.Items(.SelectedIndex), clsMyList)
                                    ObjParameter.Value = mList.ItemData
                                End With
                            End If
                        End If
                    End If

                Loop
                ' Closed before Fill because the command runs on the same connection as this
                ' reader.
                RS.Close()

                ' StoredProcedure makes ProcedureName run as a procedure name with these named
                ' parameters, not as SQL text.
                ObjCommand.CommandType = CommandType.StoredProcedure
                Dim ObjConn As New SqlClient.SqlConnection
                Try
                    ObjConn.ConnectionString = strConnectionString
                    ObjConn.Open()
                    MyDataAdapter = New SqlClient.SqlDataAdapter(ObjCommand)
                    MyDataAdapter.SelectCommand.CommandType = CommandType.StoredProcedure
                    MyDataSet = New DataSet
                    ' Fill runs the procedure and loads each result set it returns as a table of
                    ' MyDataSet. If it throws, the empty Catch below swallows the error, and
                    ' MyDataSet, now a new and possibly empty DataSet, is still returned.
                    MyDataAdapter.Fill(MyDataSet)
                    ObjConn.Close()
                    MyDataAdapter.Dispose()
                    MyDataSet.Dispose()
                Catch ex As Exception
                Finally
                    ObjConn.Close()
                End Try
            Catch ex As Exception
                ' An error during binding, such as a failed cast or conversion, ends the work
                ' before Fill and leaves MyDataSet as Nothing.
                strRecord = 0
            End Try
            ObjCommand.Dispose()
        End If
        If Not RS.IsClosed Then RS.Close()
        ' MyDataSet is cleared on entry, so a path that does not fill it returns Nothing.
        Return MyDataSet
    End Function

    Public Function ExecuteUpdateData(ByVal DBConn As SqlClient.SqlConnection, ByVal DBTransaction As SqlClient.SqlTransaction, ByVal MeForm As Control, ByVal lPrompt As Boolean, ByVal ProcedureName As String, ByVal PageMode As String, ByRef ReturnMessage As String) As Long
        Dim ObjParameter As SqlClient.SqlParameter
        Dim ObjCommand As SqlClient.SqlCommand
        Dim ObjParaCommand As SqlClient.SqlCommand
        Dim RS As SqlClient.SqlDataReader

        Dim lParaIndex As Integer = 0
        Dim lParaName As String = ""
        Dim lParaType As String = ""
        Dim lParaMaxlength As Integer = 0
        Dim lParaPrecision As Integer = 0
        Dim lParaIsOut As Boolean = False
        Dim lParaInput As String = ""
        Dim lSQLCommand As String

        Dim strRecord As Long = 0

        Dim foundComponent As Control

        lSQLCommand = "Execute SysObjects_ListData @ProcName"
        ' A command on a connection with an open transaction must carry that transaction, so each
        ' command here gets DBTransaction.
        ObjParaCommand = New SqlClient.SqlCommand(lSQLCommand, DBConn, DBTransaction)
        ObjParaCommand.Parameters.AddWithValue("@ProcName", If(ProcedureName, ""))
        RS = ObjParaCommand.ExecuteReader()
        If RS.HasRows Then
            Do While RS.Read
                lParaIndex = lParaIndex + 1
                lParaInput = lParaInput & "?,"
            Loop
        End If
        RS.Close()
        ObjParaCommand.Dispose()

        ObjParaCommand = New SqlClient.SqlCommand(lSQLCommand, DBConn, DBTransaction)
        ObjParaCommand.Parameters.AddWithValue("@ProcName", If(ProcedureName, ""))
        RS = ObjParaCommand.ExecuteReader()
        ' A procedure with no parameter rows is never run, and 0 is returned.
        If RS.HasRows Then
            Try
                lParaInput = Left(lParaInput, lParaInput.Length - 1)
                ObjCommand = New SqlClient.SqlCommand(ProcedureName, DBConn, DBTransaction)
                Do While RS.Read
                    lParaName = RS("Parameter_Name").ToString
                    lParaType = RS("Parameter_Type").ToString
                    lParaMaxlength = Convert.ToInt32(RS("max_length").ToString)
                    lParaPrecision = RS("precision").ToString
                    lParaIsOut = Convert.ToBoolean(RS("is_output").ToString)

                    If lParaMaxlength > 0 And lParaPrecision = 0 Then
                        ObjParameter = ObjCommand.Parameters.Add(lParaName, GetSqlDbType(lParaType), lParaMaxlength)
                    Else
                        ObjParameter = ObjCommand.Parameters.Add(lParaName, GetSqlDbType(lParaType))
                    End If

                    If lParaIsOut Then
                        ObjParameter.Direction = ParameterDirection.Output
                        If lParaPrecision = 0 Then
                            ObjParameter.Value = ""
                        Else
                            ObjParameter.Value = 0
                        End If
                    Else

                        ' Session-variable parameters work as in GetDataSet: "@sssUserId" reads
                        ' GetVariableValue("UserId").
                        If lParaName.Substring(1, 3).ToLower = "sss" Then
                            ObjParameter.Value = GetVariableValue(lParaName.Substring(4)).ToString()
                            Continue Do
                        End If

                        foundComponent = FindAllControl(MeForm, lParaName.Replace("@", ""))
                        If foundComponent Is Nothing Then
                        Else
                            ObjParameter.Value = foundComponent.Text
                            If TypeOf foundComponent Is TextBox Then
                                ObjParameter.Value = CType(foundComponent, TextBox).Text
                            ElseIf TypeOf foundComponent Is ComboBox Then
                                ObjParameter.Value = 0
                                With CType(foundComponent, ComboBox)
                                    If .Items.Count > 0 Then
                                        If .SelectedIndex >= 0 Then
                                            If .Items(.SelectedIndex).GetType().Name = "String" Then
                                                ObjParameter.Value = .Items(.SelectedIndex)
                                            Else
                                                mList = CType(.Items(.SelectedIndex), clsMyList)
                                                ' The names that take the item's default member
                                                ' differ from GetDataSet's list, and this method has
                                                ' no clsMyListText case.
                                                If lParaName.Contains("cmbParity") Or lParaName.Contains("cmbRptDisplayDateTime") Or lParaName.Contains("cmbDeviceType") Then
                                                    ObjParameter.Value = mList("")
                                                Else
                                                    ObjParameter.Value = mList.ItemData
                                                End If
                                            End If
                                        End If
                                    End If
                                End With
                            ElseIf TypeOf foundComponent Is CheckBox Then
                                ObjParameter.Value = CType(foundComponent, CheckBox).Checked
                            ElseIf TypeOf foundComponent Is DateTimePicker Then
                                ' Dates use TranslateDate here, not TranslateDateTime.
                                ObjParameter.Value = TranslateDate(CType(foundComponent, DateTimePicker).Value)
                            ElseIf TypeOf foundComponent Is RadioButton Then
                                ObjParameter.Value = CType(foundComponent, RadioButton).Checked
                            ElseIf TypeOf foundComponent Is ListBox Then
                                With CType(foundComponent, ListBox)
                                    mList = CType(.Items(.SelectedIndex), clsMyList)
                                    ObjParameter.Value = mList.ItemData
                                End With
                            End If
                        End If
                    End If
                Loop
                RS.Close()

                ObjCommand.CommandType = CommandType.StoredProcedure
                ' Runs on DBConn within DBTransaction, and committing or rolling back is left to
                ' the caller.
                ObjCommand.ExecuteNonQuery()

                ' Output values arrive as Object and are converted to Long. A null @ReturnId fails
                ' that conversion and lands in the Catch, giving 0.
                strRecord = ObjCommand.Parameters("@ReturnId").Value
                ReturnMessage = ObjCommand.Parameters("@ReturnMessage").Value

                ' A 0 id means the procedure reported failure, so its message is shown whenever
                ' lPrompt is set. A nonzero id shows a message only when it is not blank.
                If strRecord = 0 Then
                    If lPrompt Then MsgBox(ReturnMessage.ToUpper, MsgBoxStyle.Information)
                Else
                    If lPrompt Then
                        If ReturnMessage.Trim <> "" Then MsgBox(ReturnMessage.ToUpper, MsgBoxStyle.Information)
                    End If
                End If

            Catch ex As Exception
                ' Any failure in binding or execution returns 0, the same value as a failure
                ' reported by the procedure.
                If lPrompt Then MsgBox(ex.Message)
                strRecord = 0
            End Try
            ObjCommand.Dispose()

        End If
        If Not RS.IsClosed Then RS.Close()

        ExecuteUpdateData = strRecord
    End Function

    Public Function ExecuteUpdateData(ByVal DBConn As SqlClient.SqlConnection, ByVal DBTransaction As SqlClient.SqlTransaction, ByVal MeForm As Control, ByVal lPrompt As Boolean, ByVal ProcedureName As String, ByVal PageMode As String, ByRef ReturnMessage As String, ByVal Grid As DataGridView) As Long()
        Dim ObjParameter As SqlClient.SqlParameter
        Dim ObjCommand As SqlClient.SqlCommand
        Dim ObjParaCommand As SqlClient.SqlCommand
        Dim RS As SqlClient.SqlDataReader

        Dim lParaIndex As Integer = 0
        Dim lParaName As String = ""
        Dim lParaType As String = ""
        Dim lParaMaxlength As Integer = 0
        Dim lParaPrecision As Integer = 0
        Dim lParaIsOut As Boolean = False
        Dim lParaInput As String = ""
        Dim lSQLCommand As String

        ' Holds one slot per grid row. A grid with no rows gives an empty array, and the loop
        ' below never runs.
        Dim strRecord(Grid.Rows.Count - 1) As Long

        Dim foundComponent As Control

        lSQLCommand = "Execute SysObjects_ListData @ProcName"
        ObjParaCommand = New SqlClient.SqlCommand(lSQLCommand, DBConn, DBTransaction)
        ObjParaCommand.Parameters.AddWithValue("@ProcName", If(ProcedureName, ""))
        RS = ObjParaCommand.ExecuteReader()
        If RS.HasRows Then
            Do While RS.Read
                lParaIndex = lParaIndex + 1
                lParaInput = lParaInput & "?,"
            Loop
        End If
        RS.Close()
        ObjParaCommand.Dispose()

        ' Parameter metadata is read again for each row, and each row gets its own new command.
        For i As Integer = 0 To Grid.Rows.Count - 1
            ObjParaCommand = New SqlClient.SqlCommand(lSQLCommand, DBConn, DBTransaction)
            ObjParaCommand.Parameters.AddWithValue("@ProcName", If(ProcedureName, ""))
            RS = ObjParaCommand.ExecuteReader()
            ' When the metadata query returns no rows, the row is skipped and its slot keeps 0.
            If RS.HasRows Then
                Try
                    ObjCommand = New SqlClient.SqlCommand(ProcedureName, DBConn, DBTransaction)
                    Do While RS.Read
                        lParaName = RS("Parameter_Name").ToString
                        lParaType = RS("Parameter_Type").ToString
                        lParaMaxlength = Convert.ToInt32(RS("max_length").ToString)
                        lParaPrecision = RS("precision").ToString
                        lParaIsOut = Convert.ToBoolean(RS("is_output").ToString)

                        ' Image parameters are added without a size, even when max_length is
                        ' positive.
                        If lParaMaxlength > 0 And lParaPrecision = 0 And lParaType.ToUpper <> "Image".ToUpper Then
                            ObjParameter = ObjCommand.Parameters.Add(lParaName, GetSqlDbType(lParaType), lParaMaxlength)
                        Else
                            ObjParameter = ObjCommand.Parameters.Add(lParaName, GetSqlDbType(lParaType))
                        End If

                        If lParaIsOut Then
                            ObjParameter.Direction = ParameterDirection.Output
                            If lParaPrecision = 0 Then
                                ObjParameter.Value = ""
                            Else
                                ObjParameter.Value = 0
                            End If
                        Else
                            If lParaName.Substring(1, 3).ToLower = "sss" Then
                                ObjParameter.Value = GetVariableValue(lParaName.Substring(4)).ToString()
                                Continue Do
                            ElseIf lParaName.Substring(1, 3).ToLower = "hdn" Then
                                foundComponent = FindAllControl(MeForm, lParaName.Replace("@", ""))
                                If foundComponent Is Nothing Then
                                Else
                                    ObjParameter.Value = foundComponent.Text
                                    If TypeOf foundComponent Is TextBox Then
                                        ObjParameter.Value = CType(foundComponent, TextBox).Text
                                    End If
                                End If
                            Else
                                If lParaType.ToUpper = "Image".ToUpper Then
                                    ' The cell lookup drops the "@" and a three-character prefix,
                                    ' so "@abcQty" reads column "Qty". Image cells are re-encoded
                                    ' by GetImgValue and sent as bytes, and an empty image cell
                                    ' throws into the Catch, which gives that row 0.
                                    ObjParameter.Value = GetImgValue(Grid.Rows(i).Cells(lParaName.Substring(4)).Value).ToArray()
                                Else
                                    ' And binds tighter than Or, so this matches names containing
                                    ' "Right" with "Menu", or "Right" with "Print". Those cells
                                    ' are sent as Int16.
                                    If lParaName.Contains("Right") And lParaName.Contains("Menu") Or lParaName.Contains("Right") And lParaName.Contains("Print") Then
                                        ObjParameter.Value = Convert.ToInt16(Grid.Rows(i).Cells(lParaName.Substring(4)).Value)
                                    Else
                                        ' Null cells are sent as 0 rather than DBNull, and other
                                        ' values pass through unchanged.
                                        ObjParameter.Value = IIf(IsDBNull(Grid.Rows(i).Cells(lParaName.Substring(4)).Value), 0, Grid.Rows(i).Cells(lParaName.Substring(4)).Value)
                                    End If
                                End If
                            End If
                        End If

                    Loop
                    ' Closed before executing because the command shares this reader's connection.
                    RS.Close()

                    ObjCommand.CommandType = CommandType.StoredProcedure
                    ObjCommand.ExecuteNonQuery()

                    strRecord(i) = ObjCommand.Parameters("@ReturnId").Value
                    ReturnMessage = ObjCommand.Parameters("@ReturnMessage").Value

                    ' Unlike the single-call overload, a 0 id shows its message even when lPrompt
                    ' is False, and messages are not upper-cased.
                    If strRecord(i) = 0 Then
                        MsgBox(ReturnMessage, MsgBoxStyle.OkOnly)
                    Else
                        If lPrompt Then
                            If ReturnMessage.Trim <> "" Then MsgBox(ReturnMessage, MsgBoxStyle.OkOnly)
                        End If
                    End If

                Catch ex As Exception
                    If lPrompt Then MsgBox(ex.Message)
                    ' A failed row gets 0 and the loop moves on to the next row. Earlier rows have
                    ' already run within the transaction.
                    strRecord(i) = 0
                End Try
                ObjCommand.Dispose()
            End If
            ' Closed on every path, or the next row's ExecuteReader fails on the connection.
            If Not RS.IsClosed Then RS.Close()
        Next i
        ExecuteUpdateData = strRecord
    End Function

    Public Function ChangePassword(ByVal DBConn As SqlClient.SqlConnection, ByVal MeForm As Control, ByVal lPrompt As Boolean, ByVal ProcedureName As String, ByRef ReturnMessage As String) As String
        Dim ObjParameter As SqlClient.SqlParameter
        Dim ObjCommand As SqlClient.SqlCommand
        Dim ObjParaCommand As SqlClient.SqlCommand
        Dim RS As SqlClient.SqlDataReader
        ' Starts as the string "0", which is also what is returned on any failure.
        Dim strRecord As String = 0

        Dim lParaIndex As Integer = 0
        Dim lParaName As String = ""
        Dim lParaType As String = ""
        Dim lParaMaxlength As Integer = 0
        Dim lParaPrecision As Integer = 0
        Dim lParaIsOut As Boolean = False
        Dim lParaInput As String = ""
        Dim lSQLCommand As String

        Dim foundComponent As Control


        lSQLCommand = "Execute SysObjects_ListData @ProcName"
        ObjParaCommand = New SqlClient.SqlCommand(lSQLCommand, DBConn)
        ObjParaCommand.Parameters.AddWithValue("@ProcName", If(ProcedureName, ""))
        RS = ObjParaCommand.ExecuteReader()
        If RS.HasRows Then
            Do While RS.Read
                lParaIndex = lParaIndex + 1
                lParaInput = lParaInput & "?,"
            Loop
        End If
        RS.Close()
        ObjParaCommand.Dispose()

        ObjParaCommand = New SqlClient.SqlCommand(lSQLCommand, DBConn)
        ObjParaCommand.Parameters.AddWithValue("@ProcName", If(ProcedureName, ""))
        RS = ObjParaCommand.ExecuteReader()
        If RS.HasRows Then
            Try
                lParaInput = Left(lParaInput, lParaInput.Length - 1)
                ObjCommand = New SqlClient.SqlCommand(ProcedureName, DBConn)
                Do While RS.Read
                    lParaName = RS("Parameter_Name").ToString
                    lParaType = RS("Parameter_Type").ToString
                    lParaMaxlength = Convert.ToInt32(RS("max_length").ToString)
                    lParaPrecision = RS("precision").ToString
                    lParaIsOut = Convert.ToBoolean(RS("is_output").ToString)

                    If lParaMaxlength > 0 And lParaPrecision = 0 Then
                        ObjParameter = ObjCommand.Parameters.Add(lParaName, GetSqlDbType(lParaType), lParaMaxlength)
                    Else
                        ObjParameter = ObjCommand.Parameters.Add(lParaName, GetSqlDbType(lParaType))
                    End If

                    If lParaIsOut Then
                        ObjParameter.Direction = ParameterDirection.Output
                        If lParaPrecision = 0 Then
                            ObjParameter.Value = ""
                        Else
                            ObjParameter.Value = 0
                        End If
                    Else
                        If lParaName.Substring(1, 3).ToLower = "sss" Then
                            ObjParameter.Value = GetVariableValue(lParaName.Substring(4)).ToString()
                            Continue Do
                        End If

                        ' Controls are found by name under MeForm, the same way as in GetDataSet.
                        foundComponent = FindAllControl(MeForm, lParaName.Replace("@", ""))
                        If foundComponent Is Nothing Then
                        Else
                            ObjParameter.Value = foundComponent.Text
                            If TypeOf foundComponent Is TextBox Then
                                ObjParameter.Value = CType(foundComponent, TextBox).Text
                            ElseIf TypeOf foundComponent Is ComboBox Then
                                ObjParameter.Value = 0
                                With CType(foundComponent, ComboBox)
                                    If .Items.Count > 0 Then
                                        If .SelectedIndex >= 0 Then
                                            If .Items(.SelectedIndex).GetType().Name = "String" Then
                                                ObjParameter.Value = .Items(.SelectedIndex)
                                            Else
                                                ' Only clsMyList items are handled here, and there
                                                ' is no name-based choice of value.
                                                mList = CType(.Items(.SelectedIndex), clsMyList)
                                                ObjParameter.Value = mList.ItemData
                                            End If
                                        End If
                                    End If
                                End With
                            ElseIf TypeOf foundComponent Is CheckBox Then
                                ObjParameter.Value = CType(foundComponent, CheckBox).Checked
                            ElseIf TypeOf foundComponent Is DateTimePicker Then
                                ObjParameter.Value = TranslateDate(CType(foundComponent, DateTimePicker).Value)
                            ElseIf TypeOf foundComponent Is RadioButton Then
                                ObjParameter.Value = CType(foundComponent, RadioButton).Checked
                            ElseIf TypeOf foundComponent Is ListBox Then
                                With CType(foundComponent, ListBox)
                                    mList = CType(.Items(.SelectedIndex), clsMyList)
                                    ObjParameter.Value = mList.ItemData
                                End With
                            End If
                        End If
                    End If
                Loop
                RS.Close()

                ObjCommand.CommandType = CommandType.StoredProcedure
                ObjCommand.ExecuteNonQuery()

                ' @UserId is stored as text, and the test below compares it with 0 numerically, so
                ' a non-numeric value throws into the Catch.
                strRecord = ObjCommand.Parameters("@UserId").Value
                ReturnMessage = ObjCommand.Parameters("@ReturnMessage").Value

                ' A zero id shows the message when lPrompt is set, and a nonzero id shows nothing.
                If strRecord = 0 Then
                    If lPrompt Then MsgBox(ReturnMessage.ToUpper, MsgBoxStyle.Information)
                Else

                End If

            Catch ex As Exception
                If lPrompt Then MsgBox(ex.Message)
                ' Sets strRecord to "0" through implicit conversion.
                strRecord = 0
            End Try
            ObjCommand.Dispose()

        End If
        If Not RS.IsClosed Then RS.Close()
        ChangePassword = strRecord
    End Function

    ''' <summary>
    ''' Re-encodes an image into a memory stream in the image's own RawFormat, saving from a new
    ''' Bitmap copy of it. The stream is disposed when the Using block exits, and the grid caller
    ''' reads it through ToArray, which MemoryStream still supports after closing. A null image
    ''' makes the Bitmap constructor throw.
    ''' </summary>
    Public Function GetImgValue(ByVal GirdImg1 As Image) As MemoryStream
        Using mstream As New MemoryStream()
            Using iBitmap As Bitmap = New Bitmap(GirdImg1)
                iBitmap.Save(mstream, GirdImg1.RawFormat)
            End Using
            Return mstream
        End Using
    End Function

    ''' <summary>
    ''' Checks a login by running ProcedureName on DBConn and copies its outputs into global
    ''' variables instead of returning them. With no declared return type it returns Object, and
    ''' that value is 0 on every path, so callers read gblUserAuthentication and the other globals.
    ''' </summary>
    Public Function UserLoginCheck(ByVal DBConn As SqlClient.SqlConnection, ByVal MeForm As Control, ByVal ProcedureName As String)
        Dim ObjParameter As SqlClient.SqlParameter
        Dim ObjCommand As SqlClient.SqlCommand
        Dim ObjParaCommand As SqlClient.SqlCommand
        Dim RS As SqlClient.SqlDataReader
        Dim strRecord As Long = 0

        Dim lParaIndex As Integer = 0
        Dim lParaName As String = ""
        Dim lParaType As String = ""
        Dim lParaMaxlength As Integer = 0
        Dim lParaPrecision As Integer = 0
        Dim lParaIsOut As Boolean = False
        Dim lParaInput As String = ""
        Dim lSQLCommand As String

        Dim foundComponent As Control


        lSQLCommand = "Execute SysObjects_ListData @ProcName"
        ObjParaCommand = New SqlClient.SqlCommand(lSQLCommand, DBConn)
        ObjParaCommand.Parameters.AddWithValue("@ProcName", If(ProcedureName, ""))
        RS = ObjParaCommand.ExecuteReader()
        If RS.HasRows Then
            Do While RS.Read
                lParaIndex = lParaIndex + 1
                lParaInput = lParaInput & "?,"
            Loop
        End If
        RS.Close()
        ObjParaCommand.Dispose()

        ObjParaCommand = New SqlClient.SqlCommand(lSQLCommand, DBConn)
        ObjParaCommand.Parameters.AddWithValue("@ProcName", If(ProcedureName, ""))
        RS = ObjParaCommand.ExecuteReader()
        If RS.HasRows Then
            Try
                lParaInput = Left(lParaInput, lParaInput.Length - 1)
                ObjCommand = New SqlClient.SqlCommand(ProcedureName, DBConn)
                Do While RS.Read
                    lParaName = RS("Parameter_Name").ToString
                    lParaType = RS("Parameter_Type").ToString
                    lParaMaxlength = Convert.ToInt32(RS("max_length").ToString)
                    lParaPrecision = RS("precision").ToString
                    lParaIsOut = Convert.ToBoolean(RS("is_output").ToString)

                    If lParaMaxlength > 0 And lParaPrecision = 0 Then
                        ObjParameter = ObjCommand.Parameters.Add(lParaName, GetSqlDbType(lParaType), lParaMaxlength)
                    Else
                        ObjParameter = ObjCommand.Parameters.Add(lParaName, GetSqlDbType(lParaType))
                    End If

                    If lParaIsOut Then
                        ObjParameter.Direction = ParameterDirection.Output
                        If lParaPrecision = 0 Then
                            ObjParameter.Value = ""
                        Else
                            ObjParameter.Value = 0
                        End If
                    Else
                        If lParaName.Substring(1, 3).ToLower = "sss" Then
                            ObjParameter.Value = GetVariableValue(lParaName.Substring(4)).ToString()
                            Continue Do
                        End If

                        foundComponent = FindAllControl(MeForm, lParaName.Replace("@", ""))
                        If foundComponent Is Nothing Then
                        Else
                            ObjParameter.Value = foundComponent.Text
                            If TypeOf foundComponent Is TextBox Then
                                ObjParameter.Value = CType(foundComponent, TextBox).Text
                            ElseIf TypeOf foundComponent Is ComboBox Then
                                ObjParameter.Value = 0
                                With CType(foundComponent, ComboBox)
                                    If .Items.Count > 0 Then
                                        If .SelectedIndex >= 0 Then
                                            If .Items(.SelectedIndex).GetType().Name = "String" Then
                                                ObjParameter.Value = .Items(.SelectedIndex)
                                            Else
                                                mList = CType(.Items(.SelectedIndex), clsMyList)
                                                ObjParameter.Value = mList.ItemData
                                            End If
                                        End If
                                    End If
                                End With
                            ElseIf TypeOf foundComponent Is CheckBox Then
                                ObjParameter.Value = CType(foundComponent, CheckBox).Checked
                            ElseIf TypeOf foundComponent Is DateTimePicker Then
                                ObjParameter.Value = TranslateDate(CType(foundComponent, DateTimePicker).Value)
                            ElseIf TypeOf foundComponent Is RadioButton Then
                                ObjParameter.Value = CType(foundComponent, RadioButton).Checked
                            ElseIf TypeOf foundComponent Is ListBox Then
                                With CType(foundComponent, ListBox)
                                    mList = CType(.Items(.SelectedIndex), clsMyList)
                                    ObjParameter.Value = mList.ItemData
                                End With
                            End If
                        End If
                    End If
                Loop
                RS.Close()

                ObjCommand.CommandType = CommandType.StoredProcedure
                ObjCommand.ExecuteNonQuery()

                ' The value is read as text and compared with "1" and "2" below.
                gblUserAuthentication = ObjCommand.Parameters("@UserAuthentication").Value


                ' An authentication value of "1" or "2" counts as success and fills the user
                ' globals. Any other value clears them and keeps only the message.
                If gblUserAuthentication = "1" Or gblUserAuthentication = "2" Then
                    gblUserId = ObjCommand.Parameters("@UserId").Value
                    gblUserGroupId = ObjCommand.Parameters("@UserGroupId").Value
                    gblUserName = ObjCommand.Parameters("@UserName").Value
                    ' Each of these outputs must be declared by the procedure, because a missing
                    ' one throws into the Catch, which clears the user globals.
                    gblBusinessUnitId = ObjCommand.Parameters("@BusinessUnitId").Value
                    gblAccessibleBusinessUnitId = ObjCommand.Parameters("@AccessibleBusinessUnitId").Value
                    gblErrorMsg = ObjCommand.Parameters("@ReturnMessage").Value
                Else
                    gblUserId = ""
                    gblUserGroupId = ""
                    ' gblLoginName is cleared on failure but not set on success, so after a
                    ' success it keeps whatever value it already held.
                    gblLoginName = ""
                    gblUserName = ""
                    gblBusinessUnitId = ""
                    gblAccessibleBusinessUnitId = ""
                    gblErrorMsg = ObjCommand.Parameters("@ReturnMessage").Value
                End If
            Catch ex As Exception
                ' A failed call is no login, whatever an earlier call left.
                gblUserAuthentication = ""
                gblUserId = ""
                gblUserGroupId = ""
                gblLoginName = ""
                gblUserName = ""
                gblBusinessUnitId = ""
                gblAccessibleBusinessUnitId = ""
                ' Keeps the return value at 0, the same as on success.
                strRecord = 0
            End Try
            ObjCommand.Dispose()
        End If
        If Not RS.IsClosed Then RS.Close()
        Return strRecord
    End Function

    ''' <summary>
    ''' Maps a SQL Server type name, trimmed and compared in upper case, to the SqlDbType used when
    ''' adding parameters. "nvarchar " gives NVarChar, while TEXT and any name not listed, such as
    ''' "bit" or "uniqueidentifier", give VarChar. A Nothing argument throws at Trim.
    ''' </summary>
    Public Function GetSqlDbType(ByVal DataType As String) As SqlDbType
        ' This initial value is always replaced, since Case Else covers every name not listed.
        Dim functionReturnValue As SqlDbType = Nothing

        functionReturnValue = Nothing

        Select Case DataType.Trim.ToUpper
            Case "BIGINT"
                functionReturnValue = SqlDbType.BigInt
            Case "TINYINT"
                functionReturnValue = SqlDbType.TinyInt
            Case "SMALLINT"
                functionReturnValue = SqlDbType.SmallInt
            Case "NVARCHAR"
                functionReturnValue = SqlDbType.NVarChar
            Case "VARCHAR"
                functionReturnValue = SqlDbType.VarChar
            Case "CHAR"
                functionReturnValue = SqlDbType.Char
            Case "DATETIME"
                functionReturnValue = SqlDbType.DateTime
            Case "DATE"
                functionReturnValue = SqlDbType.Date
            Case "FLOAT"
                functionReturnValue = SqlDbType.Float
            Case "MONEY"
                functionReturnValue = SqlDbType.Money
            Case "DECIMAL"
                functionReturnValue = SqlDbType.Decimal
            Case "REAL"
                functionReturnValue = SqlDbType.Real
            Case "INT"
                functionReturnValue = SqlDbType.Int
            Case "VARIANT"
                functionReturnValue = SqlDbType.Variant
            Case "IMAGE"
                functionReturnValue = SqlDbType.Image
            Case "TEXT"
                functionReturnValue = SqlDbType.VarChar
            Case Else
                functionReturnValue = SqlDbType.VarChar

        End Select

        GetSqlDbType = functionReturnValue
    End Function


End Class
