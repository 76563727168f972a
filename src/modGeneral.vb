' Shared helpers for the Windows Forms client: form and control sizing against MDIParent1, value
' formatting for SQL text, combo/list selection by clsMyList data, and database access through
' ADO.NET. Reads and the ProjectSearch lookups use the global strConnectionString, while
' UpdateTableQuery and ExecuteSP write through strArchiveConnectionString. DeleteRecords and
' OpenReport are both driven by rows of the ProjectSearch table, which name a delete procedure or
' a report definition for a search code. OpenReport keeps its command, reader, adapter and result
' in module-level fields, so those fields hold the last report's objects between calls. The rest
' of the module manages helper processes, threads and string checks.
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.ServiceProcess
Imports System.Text.RegularExpressions
Imports System.Diagnostics
Imports System.Threading
Imports System.Management

Module modGeneral

	''' <summary>
	''' Holds the last statement built by DeleteRecords; it is module-wide, so each DeleteRecords
	''' row overwrites it.
	''' </summary>
	Private strQuery As String
	''' <summary>
	''' These fields are reused by OpenReport on every call; SQLCmd is created once when the module
	''' starts and only its Connection and CommandText change per call.
	''' </summary>
	Private SQLDr As SqlDataReader
	Private MyDataAdapter As SqlDataAdapter
	Private MyDataSet As DataSet
	Private MyDataTable As DataTable
	Dim SQLCmd As New SqlCommand
	''' <summary>
	''' Computed once, on first use of the module, as Log.txt in the executable's folder.
	''' </summary>
	Private LOG_FILE_NAME As String = Application.StartupPath & "\Log.txt"

	''' <summary>
	''' Pins the form to the MDI parent's top-left corner and sizes it to the parent minus fixed
	''' margins for the parent's chrome.
	''' </summary>
	Public Sub SetFormPosition(ByVal frmActiveForm As Form)
		frmActiveForm.Top = 0
		frmActiveForm.Left = 0
		frmActiveForm.Height = MDIParent1.Height - 135
		frmActiveForm.Width = MDIParent1.Width - 15
	End Sub

	''' <summary>
	''' Null or empty input gives "0"; otherwise the text goes through CDbl and back to String, so
	''' "007" becomes "7" and text that is not numeric raises an InvalidCastException to the caller.
	''' </summary>
	Public Function TranslateNumber(ByVal strValue As String) As String
		If Not IsNothing(strValue) Then
			If Len(strValue) > 0 Then
				Return CDbl(strValue)
			Else
				Return "0"
			End If

		Else
			Return "0"
		End If
	End Function

	''' <summary>
	''' Builds year/month/day with "/" separators and no zero padding; a DBNull value yields the
	''' text "NUll", which callers place unquoted into SQL.
	''' </summary>
	Public Function TranslateDate(ByVal strValue As Object) As String
		If Not IsDBNull(strValue) Then
			Dim dt As Date = CDate(strValue)
			TranslateDate = dt.Year & "/" & dt.Month & "/" & dt.Day
		Else
			Return "NUll"
		End If
	End Function

	''' <summary>
	''' Same layout as TranslateDate plus hour:minute:second, also without zero padding.
	''' </summary>
	Public Function TranslateDateTime(ByVal strValue As Object) As String
		If Not IsDBNull(strValue) Then
			Dim dt As Date = CDate(strValue)
			TranslateDateTime = dt.Year & "/" & dt.Month & "/" & dt.Day & " " & dt.Hour & ":" & dt.Minute & ":" & dt.Second
		Else
			Return "NUll"
		End If
	End Function


	''' <summary>
	''' Sizes a tab control or grid from the form's size; only a GroupBox named exactly "grpToolBar"
	''' is moved, to a fixed offset from the form's right edge. Every control passed in gets the
	''' hand cursor, whatever its type.
	''' </summary>
	Public Sub SetControlPosition(ByVal frmActiveForm As Form, ByVal ctrlActiveControl As Control)
		If TypeOf ctrlActiveControl Is TabControl Then
			ctrlActiveControl.Height = frmActiveForm.Height - 45
			ctrlActiveControl.Width = frmActiveForm.Width - 20
		ElseIf TypeOf ctrlActiveControl Is DataGridView Then
			ctrlActiveControl.Height = frmActiveForm.Height - 210
			ctrlActiveControl.Width = frmActiveForm.Width - 55
			ctrlActiveControl.Location = New Point(6, 90)
		ElseIf TypeOf ctrlActiveControl Is GroupBox And ctrlActiveControl.Name = "grpToolBar" Then
			ctrlActiveControl.Location = New Point(frmActiveForm.Width - 460, frmActiveForm.Top + 5)
		End If

		ctrlActiveControl.Cursor = Cursors.Hand
	End Sub

	Public Sub SetButtonToolBar(ByVal frmActiveForm As Form)

	End Sub

	''' <summary>
	''' Only the exact, case-sensitive name "UserId" is recognised; any other name returns "0".
	''' </summary>
	Public Function GetVariableValue(ByVal cVarName As String) As String
		GetVariableValue = "0"

		If cVarName = "UserId" Then
			GetVariableValue = gblUserId
		End If
	End Function

	Sub GetMainMenu()
		Dim cnnMenu As New SqlConnection
		Dim cmdMenu As New SqlCommand
		Dim drMenu As SqlDataReader
		Dim i As Integer

		cnnMenu.ConnectionString = strConnectionString
		cnnMenu.Open()
		cmdMenu.Connection = cnnMenu
		cmdMenu.CommandText = "Select * from ProjectModule Where ModuleLock=0 Order By ModuleSNo ASC"

		drMenu = cmdMenu.ExecuteReader

		i = 0

		While drMenu.Read
			If drMenu("ModuleLock") = 0 Then

			End If

		End While

		cnnMenu.Close()
		cmdMenu.Dispose()
		drMenu.Close()
	End Sub

	''' <summary>
	''' Runs a text command on a new connection to the archive database. On failure the exception
	''' message is kept in strUpdateTableQueryError and False is returned, so callers must read that
	''' global to learn why.
	''' </summary>
	Function UpdateTableQuery(ByVal strTempQuery As String, ByVal ParamArray sqlParams() As SqlParameter) As Boolean
		Dim DBConn As New SqlConnection(strArchiveConnectionString)
		Try
			DBConn.Open()

			Dim DBCmd As New SqlCommand(strTempQuery, DBConn)
			DBCmd.CommandType = CommandType.Text
			DBCmd.Parameters.AddRange(sqlParams)

			DBCmd.ExecuteNonQuery()
			DBCmd.Dispose()

			DBConn.Close()

			Return True

		Catch ex As Exception
			strUpdateTableQueryError = ex.Message
			Return False
		Finally
			DBConn.Close()
		End Try
	End Function

	''' <summary>
	''' Returns a new connection that has not been opened; callers open and close it themselves.
	''' </summary>
	Function CreateSQLConnection(ByVal ConnectionString As String) As SqlConnection
		Dim DBConn As New SqlConnection(ConnectionString)
		If DBConn.State = ConnectionState.Open Then DBConn.Close()
		Return DBConn
	End Function

	''' <summary>
	''' Runs inside the caller's connection and transaction and leaves both open. Any error is
	''' swallowed and reported only as False, so the caller decides whether to commit or roll back.
	''' </summary>
	Function UpdateTableQuery(ByVal strTempQuery As String, ByVal DBConn As SqlConnection, ByVal DBTransaction As SqlTransaction) As Boolean
		Try

			Dim DBCmd As New SqlCommand(strTempQuery, DBConn, DBTransaction)
			DBCmd.CommandType = CommandType.Text

			DBCmd.ExecuteNonQuery()
			DBCmd.Dispose()

			Return True

		Catch ex As Exception
			Return False
		Finally

		End Try
	End Function

	''' <summary>
	''' Trims the text and replaces each single quote with four quotes, so " O'Neil" becomes
	''' "O''''Neil"; ReplaceStr1 below doubles it instead, giving "O''Neil".
	''' </summary>
	Public Function ReplaceStr(ByVal str As String) As String


		ReplaceStr = Replace(Trim(str), "'", "''''")

	End Function


	Public Function ReplaceStr1(ByVal str As String) As String


		ReplaceStr1 = Replace(Trim(str), "'", "''")

	End Function

	''' <summary>
	''' Looks up every ProjectSearch row for the search code and runs that row's
	''' "&lt;SearchTable&gt;_Delete" procedure with the record id. With no matching row, or after an
	''' exception shown in a message box, the result stays at its default False.
	''' </summary>
	Public Function DeleteRecords(ByVal strSearchCode As String, ByVal lngRecordId As String) As Boolean

		Dim cnn As New SqlConnection
		Try
			Dim cmd As New SqlCommand
			Dim dr As SqlDataReader
			Dim i As Integer
			Dim blnResult As Boolean

			cnn.ConnectionString = strConnectionString
			cnn.Open()
			cmd.Connection = cnn

			cmd.CommandText = "Select * from ProjectSearch Where SearchCode= '" & Replace(strSearchCode, "'", "''") & "'"
			dr = cmd.ExecuteReader
			i = 0

			While dr.Read

				' The procedure name comes straight from the table column, while the record id is
				' embedded as a quoted literal with its quotes doubled.
				strQuery = " Execute " & dr("SearchTable") & "_Delete '" & Replace(lngRecordId, "'", "''") & "'"
				blnResult = UpdateTableQuery(strQuery)
				' Each row overwrites the result, so only the last row's delete decides what is
				' returned.
				If blnResult = True Then DeleteRecords = True Else DeleteRecords = False

			End While

			cnn.Close()
			cmd.Dispose()
			dr.Close()

		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Information)
		Finally
			cnn.Close()
		End Try
	End Function

	''' <summary>
	''' Selects the first item whose ToString equals the text exactly; when nothing matches, the
	''' current selection is left as it was. The empty-string return carries no meaning.
	''' </summary>
	Public Function SelectComboItemText(ByVal cmbName As ComboBox, ByVal strPosition As String)
		Dim i As Long

		For i = 0 To cmbName.Items.Count - 1
			If cmbName.Items(i).ToString = strPosition Then
				cmbName.SelectedIndex = i
				Return ""
			End If
		Next i

		Return ""
	End Function

	''' <summary>
	''' Every item must be a clsMyList, because the implicit conversion of a different item type
	''' raises an error. The first item whose ItemData equals the value is selected.
	''' </summary>
	Public Function selectComboItem(ByVal cmbName As ComboBox, ByVal intPosition As Long)
		Dim i As Long

		For i = 0 To cmbName.Items.Count - 1
			Dim clList As clsMyList
			clList = cmbName.Items(i)
			If clList.ItemData = intPosition Then
				cmbName.SelectedIndex = i
				Return ""
			End If
		Next i

		Return ""
	End Function

	''' <summary>
	''' Same search as the overload above, but it matches clsMyList.Name against the text.
	''' </summary>
	Public Function selectComboItem(ByVal cmbName As ComboBox, ByVal intPosition As String)
		Dim i As Long

		For i = 0 To cmbName.Items.Count - 1
			Dim clList As clsMyList
			clList = cmbName.Items(i)
			If clList.Name = intPosition Then
				cmbName.SelectedIndex = i
				Return ""
			End If
		Next i

		Return ""
	End Function

	''' <summary>
	''' Takes a comma-separated list of ItemData values and sets SelectedIndex for every list item
	''' that matches any of them, so in a single-selection list the last match in list order ends up
	''' selected.
	''' </summary>
	Public Function selectListBoxItem(ByVal lstName As ListBox, ByVal strListItem As String)

		Dim strItemValue As Long
		Dim i, j As Long
		' Stray leading and trailing commas are dropped before splitting, so ",3,7," gives the
		' values "3" and "7".
		strListItem = strListItem.TrimStart(New Char() {","c}).TrimEnd(New Char() {","c})
		Dim strItemList() As String = strListItem.Split(New Char() {","c})

		For i = 0 To lstName.Items.Count - 1
			Dim clList As clsMyList
			clList = lstName.Items(i)
			For j = 0 To UBound(strItemList)
				If clList.ItemData = strItemList(j) Then lstName.SelectedIndex = i : selectListBoxItem = ""
			Next j
		Next i

		selectListBoxItem = ""

	End Function

	''' <summary>
	''' Completes typed combo text against the list: the first item that starts with the text is
	''' selected and its untyped tail highlighted. Without a match and with more than one character
	''' typed, the last character is dropped and the search retried until a match is found, unless
	''' MatchList stops at the first miss. Any exception ends the routine silently.
	''' </summary>
	Public Sub AutoComplete(ByVal cbo As ComboBox, ByVal e As KeyEventArgs, Optional ByVal MatchList As Boolean = False)

		Dim intIndex As Integer
		Dim bDone As Boolean
		Dim [sTop] As String
		Dim sTmp As String

		Try
			'handle the backspace key
			If cbo.Text = "" Then Exit Sub
			' Backspace removes one more character from the current text before the search.
			If e.KeyCode = Keys.Back Then
				cbo.Text = Mid$(cbo.Text, 1, Len(cbo.Text) - 1)
			End If
			If e.KeyCode = Keys.Left Or _
			e.KeyCode = Keys.Right Or _
			e.KeyCode = Keys.Up Or _
			e.KeyCode = Keys.Down Or _
			e.KeyCode = Keys.Prior Or _
			e.KeyCode = Keys.Next Or _
			e.KeyCode = Keys.Home Or _
			e.KeyCode = Keys.End Then
				Exit Sub 'handle other control keys; no more processing needed
			End If
			' Example: with items "Apple" and "Banana" and the text "Apx", the first pass finds
			' nothing and cuts the text to "Ap"; the next pass selects "Apple" and highlights from
			' position 2.
			Do
				sTmp = cbo.Text
				intIndex = cbo.FindString(sTmp)
				If intIndex > -1 Then
					[sTop] = cbo.Items(intIndex).ToString
					cbo.SelectedIndex = intIndex
					cbo.SelectionStart = sTmp.Length
					cbo.SelectionLength = [sTop].Length
					bDone = True
				Else
					' With one character or none left and still no match, the first list item is
					' selected and its whole text highlighted.
					If sTmp.Length = 1 Or sTmp.Length = 0 Then
						'entry does not match item in list, select first item
						cbo.SelectedIndex = 0
						cbo.SelectionStart = 0
						cbo.SelectionLength = Len(cbo.Text)
						bDone = True
					Else
						If MatchList = True Then
							bDone = True
						Else
							cbo.SelectionStart = sTmp.Length - 1
							cbo.SelectionLength = sTmp.Length - 1
							cbo.Text = Mid$(cbo.Text, 1, Len(cbo.Text) - 1)
						End If
					End If
				End If
			Loop Until bDone
		Catch ex As Exception

		End Try

	End Sub

	''' <summary>
	''' Depth-first, case-insensitive search by Name that starts with the given control itself; the
	''' first match in Controls order wins, and Nothing is returned when no control matches.
	''' </summary>
	Public Function FindAllControl(ByVal MeForm As Control, ByVal ObjName As String) As Control
		If MeForm.Name.ToUpper = ObjName.ToUpper Then Return MeForm
		For Each ctlFrame As Control In MeForm.Controls
			Dim ctlObject As Control = FindAllControl(ctlFrame, ObjName)
			If ctlObject Is Nothing Then
				Continue For
			Else
				Return ctlObject
			End If
		Next
		Return Nothing
	End Function


	''' <summary>
	''' For each ProjectSearch row of the search code, gathers values from the form's named
	''' controls, runs the report procedure with them as parameters and opens a ReportViewer with
	''' the first result table. Errors are shown in a message box, and the Finally closes the reader
	''' and both connections.
	''' </summary>
	Public Sub OpenReport(ByVal MeForm As Control, ByVal strSearchCode As String)
		Dim cnn As New SqlConnection
		Dim cnnReport As New SqlConnection
		Dim aryData() As String
		Dim aryParameters() As String
		Dim strParameters As String = ""
		Dim lstParamValues As New List(Of String)
		Dim i As Integer


		cnnReport = New SqlConnection()

		Try
			cnn.ConnectionString = strConnectionString
			cnn.Open()
			SQLCmd.Connection = cnn

			SQLCmd.CommandText = "Select * from ProjectSearch Where SearchCode='" & Replace(strSearchCode, "'", "''") & "'"
			SQLDr = SQLCmd.ExecuteReader

			SQLCmd.Dispose()
			While SQLDr.Read

				' SearchReport is "#"-separated: procedure name, report name, report title and,
				' optionally, an "@"-separated list of control names, e.g.
				' "spSales#SalesRpt#Sales#txtFrom@cmbRegion".
				aryData = SQLDr("SearchReport").ToString.Split("#")
				strParameters = ""
				lstParamValues.Clear()
				' Without the fourth part the array is empty, UBound is -1, the loop is skipped
				' and the procedure runs with no arguments.
				aryParameters = If(aryData.Length >= 4, aryData(3).ToString.Split("@"), New String() {})

				i = 0

				For i = 0 To UBound(aryParameters)

					If strParameters <> "" Then strParameters &= ","

					' Each control value is collected twice: quoted into strParameters, which goes
					' to the viewer as the display value, and raw into lstParamValues, which feeds
					' the SQL parameters. A missing control counts as an empty string.
					Dim objControl As Control = FindAllControl(MeForm, aryParameters(i))
					If objControl Is Nothing Then
						strParameters &= "''"
						lstParamValues.Add("")
					ElseIf TypeOf objControl Is TextBox Then
						strParameters &= "'" & Replace(DirectCast(objControl, TextBox).Text, "'", "''") & "'"
						lstParamValues.Add(DirectCast(objControl, TextBox).Text)
					ElseIf TypeOf objControl Is Label Then
						strParameters &= "'" & Replace(DirectCast(objControl, Label).Text, "'", "''") & "'"
						lstParamValues.Add(DirectCast(objControl, Label).Text)
					ElseIf TypeOf objControl Is ComboBox Then
						If DirectCast(objControl, ComboBox).Items.Count > 0 Then
							If DirectCast(objControl, ComboBox).SelectedItem Is Nothing Then
								strParameters &= "''"
								lstParamValues.Add("")
							ElseIf DirectCast(objControl, ComboBox).SelectedItem.ItemData = 0 Then
								strParameters &= "''"
								lstParamValues.Add("")
							Else
								strParameters &= "'" & DirectCast(objControl, ComboBox).SelectedItem.ItemData & "'"
								lstParamValues.Add(CStr(DirectCast(objControl, ComboBox).SelectedItem.ItemData))
							End If
						Else
							strParameters &= "''"
							lstParamValues.Add("")
						End If
					ElseIf TypeOf objControl Is CheckBox Then
						strParameters &= "'" & DirectCast(objControl, CheckBox).Checked & "'"
						lstParamValues.Add(CStr(DirectCast(objControl, CheckBox).Checked))
					ElseIf TypeOf objControl Is RadioButton Then
						strParameters &= "'" & DirectCast(objControl, RadioButton).Checked & "'"
						lstParamValues.Add(CStr(DirectCast(objControl, RadioButton).Checked))
					ElseIf TypeOf objControl Is ListBox Then
						strParameters &= "'" & DirectCast(objControl, ListBox).SelectedItem.ItemData & "'"
						lstParamValues.Add(CStr(DirectCast(objControl, ListBox).SelectedItem.ItemData))
					ElseIf TypeOf objControl Is DateTimePicker Then
						strParameters &= "'" & TranslateDate(DirectCast(objControl, DateTimePicker).Value) & "'"
						lstParamValues.Add(TranslateDate(DirectCast(objControl, DateTimePicker).Value))
					End If

				Next i

				' The report connection is opened once and reused for every ProjectSearch row of
				' this call.
				If cnnReport.State = ConnectionState.Closed Then
					cnnReport.ConnectionString = strConnectionString
					cnnReport.Open()
				End If

				Dim strPlaceholders As String = ""
				Dim k As Integer
				For k = 0 To lstParamValues.Count - 1
					If k > 0 Then strPlaceholders &= ","
					strPlaceholders &= "@p" & k
				Next k

				' One placeholder per collected value, @p0, @p1 and so on in control-list order,
				' e.g. "Execute spSales @p0,@p1". Values are sent as strings, and SQL Server
				' converts them to the procedure's parameter types.
				MyDataAdapter = New SqlDataAdapter("Execute " & aryData(0) & " " & strPlaceholders, cnnReport)
				MyDataAdapter.SelectCommand.CommandType = CommandType.Text
				For k = 0 To lstParamValues.Count - 1
					MyDataAdapter.SelectCommand.Parameters.AddWithValue("@p" & k, lstParamValues(k))
				Next k

				MyDataSet = New DataSet
				MyDataAdapter.Fill(MyDataSet)

				MyDataTable = MyDataSet.Tables(0)

				Dim frmRptViewer As New ReportViewer()

				' Rows beyond the first table of the result set are not passed to the viewer.
				frmRptViewer.MyReportDataTable = MyDataTable
				frmRptViewer.MyReportName = aryData(1)
				frmRptViewer.MyReportTitle = aryData(2)

				If aryData.Length >= 4 Then
					frmRptViewer.MyReportParaName = aryData(3)
					frmRptViewer.MyReportParaValue = strParameters
				End If

				frmRptViewer.Show()

			End While

		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Information)
		Finally
			If SQLDr IsNot Nothing Then SQLDr.Close()
			cnn.Close()
			cnnReport.Close()
		End Try

	End Sub

	''' <summary>
	''' Waits about dblSecs seconds by polling Now in a loop. Each pass calls Application.DoEvents,
	''' so the UI stays responsive and other event handlers can run during the wait.
	''' </summary>
	Public Sub Delay(ByVal dblSecs As Double)
		Const OneSec As Double = 1.1574074074074073E-05
		Dim dblWaitTil As Date
		Now.AddSeconds(OneSec) 'Prime Now Function
		dblWaitTil = Now.AddSeconds(OneSec).AddSeconds(dblSecs)
		Do Until Now > dblWaitTil
			Application.DoEvents()
		Loop
	End Sub

	''' <summary>
	''' True only when the text has at least one letter and at least one digit; other characters are
	''' allowed, so "abc1!" passes and "abc" does not.
	''' </summary>
	Public Function IsValidAlphaNumeric(ByVal inputStr As String) As Boolean
		Dim contLetters As Boolean = False
		Dim contNumber As Boolean = False
		If String.IsNullOrEmpty(inputStr) Then
			Return False
		End If
		For cnt As Integer = 0 To inputStr.Length - 1 Step 1
			If Char.IsLetter(inputStr(cnt)) Then
				contLetters = True

			End If

			If Char.IsNumber(inputStr(cnt)) Then
				contNumber = True

			End If
		Next
		If contNumber = True AndAlso contLetters = True Then
			Return True
		End If
		Return False
	End Function

	''' <summary>
	''' Ends any running DataPolling processes first, so only the copy started here from the
	''' application folder runs afterwards, with a hidden window. Start failures are shown in a
	''' message box.
	''' </summary>
	Public Sub StartPolling()
		Dim objProcess = New Process()
		Try
			KillDataPolling()
			objProcess.StartInfo.FileName = Application.StartupPath & "\DataPolling.exe"
			objProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
			objProcess.Start()

		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Information)
		End Try
	End Sub

	''' <summary>
	''' Kills every process named DataPolling, then pauses 100 ms; errors such as a process that has
	''' already exited are ignored.
	''' </summary>
	Public Sub KillDataPolling()
		Try
			If Process.GetProcessesByName("DataPolling").Length >= 1 Then
				For Each objProcess As Process In Process.GetProcessesByName("DataPolling")
					objProcess.Kill()
				Next
				Thread.Sleep(100)
			End If
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Kills every EXCEL process visible to this user, including ones this program did not start,
	''' and ignores any errors.
	''' </summary>
	Public Sub KillExcel()
		Try
			If Process.GetProcessesByName("EXCEL").Length >= 1 Then
				For Each objProcess As Process In Process.GetProcessesByName("EXCEL")
					objProcess.Kill()
				Next
				Thread.Sleep(100)
			End If
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Queries WMI Win32_Processor; on machines with several processors the id of the last object
	''' returned is kept, and an empty string is returned when nothing is found.
	''' </summary>
	Friend Function GetProcessorId() As String
		Dim strProcessorId As String = String.Empty

		Dim query As SelectQuery = New SelectQuery("Win32_processor")
		Dim search As ManagementObjectSearcher = New ManagementObjectSearcher(query)
		Dim info As ManagementObject


		For Each info In search.Get()
			strProcessorId = info("processorId").ToString()
		Next

		Return strProcessorId
	End Function

	''' <summary>
	''' Shifts each character code up by key: "AB" with key 1 gives codes 66 and 67, so "BC". On
	''' error the message is shown and the text built so far is returned.
	''' </summary>
	Public Function Encode(ByVal usr As String, ByVal key As Integer) As String
		Dim i As Integer

		On Error GoTo errHand
		Encode = ""
		For i = 1 To Len(usr)
			Encode = Encode & Chr(LTrim(Str(Asc(Mid(usr, i, 1)) + key)))
		Next i
		Exit Function
errHand:
		MsgBox(Err.Description)
	End Function

	''' <summary>
	''' Reverses Encode by subtracting the same key. On error the message is shown and Nothing is
	''' returned, because the result is only assigned on success.
	''' </summary>
	Public Function Decode(ByVal usr As String, ByVal key As Integer) As String
		Dim i As Integer

		On Error GoTo errHand
		Dim encodeStr As String = ""
		For i = 1 To Len(usr)
			encodeStr = encodeStr & Chr(LTrim(Str(Asc(Mid(usr, i, 1)) - key)))
		Next i
		Return encodeStr
errHand:
		MsgBox(Err.Description)
	End Function

	''' <summary>
	''' Aborts a live thread; a null or finished thread is ignored, and any exception from the abort
	''' is swallowed.
	''' </summary>
	Public Sub CloseThread(ByVal thr As Threading.Thread)
		Try
			If thr IsNot Nothing Then
				If thr.IsAlive Then
					thr.Abort()
				End If
			End If
		Catch ex As Exception

		End Try
	End Sub

	Public Function IsValidEmail(ByVal email As String) As Boolean
		' The address must start with a letter, digit or hyphen and end in one of the listed
		' suffixes or any two letters. The named suffixes match only in lower case because the
		' Regex has no IgnoreCase option.
		Dim pattern As String = "^[-a-zA-Z0-9][-.a-zA-Z0-9]*@[-.a-zA-Z0-9]+(\.[-.a-zA-Z0-9]+)*\.(com|edu|info|gov|int|mil|net|org|biz|name|museum|coop|aero|pro|tv|[a-zA-Z]{2})$"

		' Create a Regex  
		Dim rg As New Regex(pattern, RegexOptions.IgnorePatternWhitespace)
		Dim isEmail As Boolean = False
		If String.IsNullOrEmpty(email) Then
			isEmail = False
		Else
			isEmail = rg.IsMatch(email)
		End If
		Return isEmail
	End Function

	''' <summary>
	''' Closes only the first MDI child whose Name equals the text exactly, compared
	''' case-sensitively.
	''' </summary>
	Public Sub CloseifOpen(ByVal frmName As String)
		For Each frm As Form In MDIParent1.MdiChildren
			If frm.Name = frmName Then
				frm.Close()
				Exit For
			End If
		Next frm
	End Sub
	''' <summary>
	'*   this function returns a filled dataset based on the sqltext passed
	''' </summary>
	''' <param name="sqlText">the sql statement to return </param>
	''' <returns> filled dataset of set of records </returns>
	''' <remarks></remarks>
	Public Function GetDataSetSql(ByVal sqlText As String, ByVal sqlcon As String) As DataSet
		Dim MyDataSet As New DataSet

		Dim MyDataAdapter As New SqlDataAdapter

		' The connection is opened before the Try, so an open failure reaches the caller without
		' running the Finally block.
		Dim DBConn As SqlConnection = CreateSQLConnection(sqlcon)
		DBConn.Open()

		Try
			MyDataAdapter = New SqlDataAdapter(sqlText, DBConn)
			' A timeout of 0 lets the query run with no time limit.
			MyDataAdapter.SelectCommand.CommandTimeout = 0
			MyDataAdapter.Fill(MyDataSet)
			Return MyDataSet

		Catch
			Throw
		Finally
			MyDataSet.Dispose()
			MyDataAdapter.Dispose()
			DBConn.Dispose()
			DBConn.Close()
		End Try
	End Function

	''' <summary>
	'*   This function returns a single value based on the query passed
	''' </summary>
	''' <param name="sqlText"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetScalarValue(ByVal sqlText As String) As String
		Dim value As String
		Dim DBConn As SqlConnection = CreateSQLConnection(strConnectionString)


		DBConn.Open()

		Try
			Dim ocm As New SqlCommand(sqlText, DBConn)
			' Convert.ToString turns a null or DBNull scalar, such as one from an empty result,
			' into an empty string.
			value = Convert.ToString(ocm.ExecuteScalar())

			Return value
		Catch
			Throw
		Finally
			DBConn.Dispose()
			DBConn.Close()
		End Try


	End Function
	''' <summary>
	'*   this function returns a filled datatable based on the sqltext passed
	''' </summary>
	''' <param name="sqlText">the sql statement to return </param>
	''' <param name="sqlcon"> sql connection string </param>
	''' <returns> filled datatable of set of records </returns>
	''' <remarks></remarks>
	Public Function GetDataTableSql(ByVal sqlText As String, ByVal sqlcon As String) As DataTable
		Dim MyDataSet As New DataSet
		Dim MyDataTable As New DataTable
		Dim MyDataAdapter As New SqlDataAdapter
		Dim DBConn As SqlConnection = CreateSQLConnection(sqlcon)
		DBConn.Open()

		Try
			MyDataAdapter = New SqlDataAdapter(sqlText, DBConn)
			MyDataAdapter.SelectCommand.CommandTimeout = 0
			MyDataAdapter.Fill(MyDataSet)
			' Only the first table of the result is returned; any further result sets are ignored.
			MyDataTable = MyDataSet.Tables(0)
			Return MyDataTable

		Catch
			Throw
		Finally
			MyDataSet.Dispose()
			MyDataTable.Dispose()
			MyDataAdapter.Dispose()

			DBConn.Dispose()
			DBConn.Close()
		End Try
	End Function

	''' <summary>
	''' Runs a stored procedure on the archive database and reads two outputs by position. The last
	''' two entries of sqlParams must be the message output (second-to-last) and the id output
	''' (last), because they are added in array order. With five parameters, for example, these are
	''' indexes 3 and 4.
	''' </summary>
	Public Sub ExecuteSP(ByVal strStoredProc As String, ByVal sqlParams As SqlParameter(), ByRef ReturnMessage As String, ByRef ReturnId As Long, ByVal strName As String)
		Dim DBConn As SqlConnection = CreateSQLConnection(strArchiveConnectionString)
		Dim DBsqlcmd As New SqlCommand(strStoredProc, DBConn)

		If DBConn.State = ConnectionState.Open Then
			DBsqlcmd = New SqlCommand(strStoredProc, DBConn)
		End If

		DBsqlcmd.CommandType = CommandType.StoredProcedure

		Try
			Dim strall As String = String.Empty
			For Each prm As SqlParameter In sqlParams
				Try
					DBsqlcmd.Parameters.Add(prm)
					' The parameter is added before its value is printed, so a null value still
					' reaches the command and only the debug string for it is skipped.
					strall = strall & "'" & prm.Value.ToString & "',"
					Debug.Print(strall)
				Catch ex As Exception

				End Try
			Next

			If DBConn.State = ConnectionState.Closed Then
				DBConn.Open()
			End If
			DBsqlcmd.ExecuteNonQuery()

			' The procedure must leave the message output as a string, because DirectCast of
			' DBNull to String raises an error.
			ReturnMessage = DirectCast(DBsqlcmd.Parameters(sqlParams.Length - 2).Value, String)
			ReturnId = Convert.ToInt64(DBsqlcmd.Parameters(sqlParams.Length - 1).Value)
		Catch
			Throw
		Finally
			If DBConn.State = ConnectionState.Open Then
				DBsqlcmd.Dispose()
				DBConn.Close()
				DBConn.Dispose()
			End If

		End Try

	End Sub

	''' <summary>
	''' Returns through RecordAffected the count from ExecuteNonQuery, which is -1 when the
	''' procedure sets NOCOUNT on.
	''' </summary>
	Public Sub ExecuteSP(ByVal strStoredProc As String, ByVal sqlParams As SqlParameter(), ByRef RecordAffected As Integer)
		Dim DBConn As SqlConnection = CreateSQLConnection(strArchiveConnectionString)
		Dim DBsqlcmd As New SqlCommand(strStoredProc, DBConn)

		If DBConn.State = ConnectionState.Open Then
			DBsqlcmd = New SqlCommand(strStoredProc, DBConn)
		End If

		DBsqlcmd.CommandType = CommandType.StoredProcedure

		Try
			Dim strall As String = String.Empty
			For Each prm As SqlParameter In sqlParams
				DBsqlcmd.Parameters.Add(prm)
			Next

			If DBConn.State = ConnectionState.Closed Then
				DBConn.Open()
			End If

			RecordAffected = DBsqlcmd.ExecuteNonQuery()
		Catch
			Throw
		Finally
			If DBConn.State = ConnectionState.Open Then
				DBsqlcmd.Dispose()
				DBConn.Close()
				DBConn.Dispose()
			End If

		End Try

	End Sub

End Module
