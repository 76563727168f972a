Imports System.Threading.Thread
Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Drawing.Font
Imports System.Net.NetworkInformation
Imports System.Management
''' <summary>
''' The fields below are shared by most routines in the module, so each call replaces the
''' connection, command, reader and query text left by the previous call.
''' </summary>
Module modProjectRelatedFunction

    Dim myReader As SqlDataReader

    Dim myCommand As SqlCommand

    Dim Conn As SqlConnection

    Dim strQuery As String

    ''' <summary>
    ''' Placeholder text for the first combo item. It is set only as a side effect of
    ''' GetProcedureName(ComboBox) and read by the procedure-driven populate routines. For a combo
    ''' name that GetProcedureName does not recognise, it keeps whatever text the previous call
    ''' left.
    ''' </summary>
    Dim strComboSelectText As String

    Dim i As Integer

    Dim clsOpenconnection As New clsConnection

    Dim clsCryptography As New clsCryptography

    Dim adapter As New SqlDataAdapter()
    Dim ds As New DataSet

    ''' <summary>
    ''' Returns the current maximum of strFieldName in strTableName, not the maximum plus one. An
    ''' empty result or a maximum of 0 is reported as 1. Any exception is caught, and the function
    ''' then returns whatever it had assigned so far, which is 0 if the query never ran.
    ''' </summary>
    Function GetMaxIdOfGivenTable(ByVal strTableName As String, ByVal strFieldName As String, Optional ByVal strClause As String = "") As Long
        Try
            Dim objclsConnection As New clsConnection
            Dim cmdMaxId As SqlCommand
            Dim rdMaxId As SqlDataReader
            Dim strMaxId As String
            Dim conMaxId As New SqlConnection(strConnectionString)
            conMaxId.Open()
            strMaxId = ""
            ' The names and strClause are joined into the SQL text as given, so strClause must be
            ' a complete fragment with its own keyword. For example, table Orders, field OrderId
            ' and clause "WHERE Status=1" give SELECT MAX(OrderId) AS MaxId FROM Orders WHERE
            ' Status=1.
            strMaxId = "SELECT MAX(" & strFieldName & ") AS MaxId FROM " & strTableName & " " & strClause

            cmdMaxId = New SqlCommand(strMaxId, conMaxId)
            rdMaxId = cmdMaxId.ExecuteReader
            GetMaxIdOfGivenTable = 0
            While rdMaxId.Read
                ' MAX yields one row. It holds DBNull when no rows match, and that is mapped to 0
                ' here so the next check can replace it.
                GetMaxIdOfGivenTable = IIf(IsDBNull(rdMaxId("MaxId")), 0, rdMaxId("MaxId"))
            End While
            ' A null MAX and a real maximum of 0 both end as 1. For example, an empty table
            ' returns 1, and a maximum of 7 returns 7.
            If (GetMaxIdOfGivenTable = 0) Then
                GetMaxIdOfGivenTable = 1
            End If
            rdMaxId.Close()
            conMaxId.Close()
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Builds the grid's columns from the SearchColumns text of the ProjectSearch row with this
    ''' code. The text is a comma-separated list of name@header@type@width entries. For example,
    ''' "CustName@Customer@T@120,Logo@Logo@I@0" gives a visible 120-pixel text column headed
    ''' Customer and bound to CustName, and a hidden image column bound to Logo. An entry with fewer
    ''' than four parts throws, and the grid keeps only the columns added before it.
    ''' </summary>
    Sub InitializeGrid(ByVal strSearchCode As String, ByVal grdSearch As DataGridView)
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader
        Dim cmdInsert As New SqlCommand
        Try
            conn.ConnectionString = strConnectionString
            conn.Open()
            cmd.Connection = conn
            cmd.CommandText = "Select * from ProjectSearch Where SearchCode=@SearchCode"
            ' Appending an empty string turns Nothing into "", so the parameter always carries a
            ' string value.
            cmd.Parameters.AddWithValue("@SearchCode", strSearchCode & "")
            dr = cmd.ExecuteReader()
            cmd.Dispose()
            ' Auto-generation is turned off so that a later data binding shows only the columns
            ' built here, matched to data through DataPropertyName.
            grdSearch.AutoGenerateColumns = False
            grdSearch.Columns.Clear()
            Dim colIdText As DataGridViewTextBoxColumn
            Dim x As Integer

            Dim myTextArray() As String
            Dim myTextInnerArray() As String
            Dim dtTable As New DataTable
            While dr.Read
                myTextInnerArray = dr("SearchColumns").ToString().Split(",")
                For x = 0 To UBound(myTextInnerArray)
                    myTextArray = myTextInnerArray(x).Split("@")
                    dtTable.Columns.Add(New DataColumn(myTextArray(0)))
                    Dim tempGridColumn As New DataGridViewColumn
                    ' Only the exact type code "I" produces an image column; every other code
                    ' produces a text column.
                    If (myTextArray(2) = "I") Then
                        tempGridColumn = New DataGridViewImageColumn()
                    Else
                        tempGridColumn = New DataGridViewTextBoxColumn
                    End If

                    tempGridColumn.HeaderText = myTextArray(1)
                    tempGridColumn.DataPropertyName = myTextArray(0)

                    ' Val returns 0 for text that does not start with a number, so an empty or
                    ' non-numeric width hides the column.
                    If (Val(myTextArray(3)) > 0) Then
                        tempGridColumn.Visible = True
                        ' This implicit conversion is stricter than Val. A width such as "120px"
                        ' passes the check above (Val gives 120) but throws here.
                        tempGridColumn.Width = myTextArray(3)
                    Else
                        tempGridColumn.Width = 0
                        tempGridColumn.Visible = False
                    End If
                    grdSearch.Columns.Add(tempGridColumn)
                Next
            End While
            dr.Close()
            Return
        Catch ex As Exception
            Return
        Finally
            ' Runs on success and failure alike. Closing the connection also ends a reader that an
            ' exception left open.
            conn.Close()
        End Try
    End Sub

    Sub PopulateDeviceTypeGroup(ByVal cmbObj As ComboBox, ByVal strWhereClause As String)
        Try
            Conn = New SqlConnection(strConnectionString)
            Conn.Open()
            If (strWhereClause.Contains(",")) Then
                strQuery = "Execute " + GetProcedureName(cmbObj) + " " + strWhereClause + ""
            Else
                strQuery = "Execute " + GetProcedureName(cmbObj) + " @WhereClause"
            End If
            myCommand = New SqlCommand(strQuery, Conn)
            ' The parameter is added in both branches, but the comma branch's command text does
            ' not refer to it.
            myCommand.Parameters.AddWithValue("@WhereClause", strWhereClause)
            myReader = myCommand.ExecuteReader
            cmbObj.Items.Clear()
            ' This relies on GetProcedureName having already run while the query text was built,
            ' so strComboSelectText belongs to this combo.
            cmbObj.Items.Add(New clsMyList(strComboSelectText, 0))
            While myReader.Read
                cmbObj.Items.Add(New clsMyList(myReader(1), myReader(0), ""))
            End While
            myReader.Close()
            myCommand.Dispose()
            Return
        Catch ex As Exception
            Return
        Finally
            Conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as PopulateDeviceTypeGroup: the procedure is chosen by combo name,
    ''' comma-containing clauses are spliced raw, and a placeholder item is added first.
    ''' </summary>
    Sub PopulateDeviceType(ByVal cmbObj As ComboBox, ByVal strWhereClause As String)
        Try
            Conn = New SqlConnection(strConnectionString)
            Conn.Open()
            If (strWhereClause.Contains(",")) Then
                strQuery = "Execute " + GetProcedureName(cmbObj) + " " + strWhereClause + ""
            Else
                strQuery = "Execute " + GetProcedureName(cmbObj) + " @WhereClause"
            End If
            myCommand = New SqlCommand(strQuery, Conn)
            myCommand.Parameters.AddWithValue("@WhereClause", strWhereClause)
            myReader = myCommand.ExecuteReader
            cmbObj.Items.Clear()
            cmbObj.Items.Add(New clsMyList(strComboSelectText, 0))
            While myReader.Read
                cmbObj.Items.Add(New clsMyList(myReader(1), myReader(0), ""))
            End While
            myReader.Close()
            myCommand.Dispose()
            Return
        Catch ex As Exception
            Return
        Finally
            Conn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' obj combo box to be filled
    ''' store procedure name
    ''' </summary>
    Sub PopulateComboBox(ByVal cmbObj As ComboBox)
        ' The procedure is chosen from the combo's Name. For an unrecognised name the text is just
        ' "Execute ", which fails before Items.Clear, so the combo keeps its old items.
        Try
            Conn = New SqlConnection(strConnectionString)
            Conn.Open()
            strQuery = "Execute " + GetProcedureName(cmbObj)
            myCommand = New SqlCommand(strQuery, Conn)
            myReader = myCommand.ExecuteReader
            cmbObj.Items.Clear()
            cmbObj.Items.Add(New clsMyList(strComboSelectText, 0))
            While myReader.Read
                cmbObj.Items.Add(New clsMyList(myReader(1), myReader(0), ""))
            End While
            myReader.Close()
            myCommand.Dispose()
            Return
        Catch ex As Exception
            Return
        Finally
            Conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the caller's query against strArchiveConnectionString rather than strConnectionString.
    ''' The strQuery parameter hides the module field of the same name. The query must return the
    ''' value in column 0 and the display text in column 1.
    ''' </summary>
    Sub PopulateComboBox(ByVal cmbObj As ComboBox, ByVal strQuery As String, ByVal strSelectText As String)
        Try
            Conn = New SqlConnection(strArchiveConnectionString)
            Conn.Open()
            myCommand = New SqlCommand(strQuery, Conn)
            myReader = myCommand.ExecuteReader
            cmbObj.Items.Clear()
            cmbObj.Items.Add(New clsMyList(strSelectText, 0))
            While myReader.Read
                cmbObj.Items.Add(New clsMyList(myReader(1), myReader(0)))
            End While
            myReader.Close()
            myCommand.Dispose()
            Return
        Catch ex As Exception
            Return
        Finally
            Conn.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Loads the whole result through strDBConnectionString, then binds the combo to a new
    ''' two-column table. The query must return EquipmentName and EquipmentId columns. The
    ''' placeholder text is fixed as "Select Equipment", whatever strSelectText holds.
    ''' </summary>
    Sub PopulateRestoreComboBox(ByVal cmbObj As ComboBox, ByVal strQuery As String, ByVal strSelectText As String)
        Try
            Conn = New SqlConnection(strDBConnectionString)
            Dim dsDataSet As New DataSet()

            Dim dtTable As DataTable
            Dim drRow As DataRow, drNewRow As DataRow
            Conn.Open()
            myCommand = New SqlCommand(strQuery, Conn)
            adapter.SelectCommand = myCommand
            adapter.Fill(dsDataSet)
            adapter.Dispose()
            myCommand.Dispose()
            ' The connection is closed right after the fill, so the table below is built without a
            ' live connection.
            Conn.Close()


            dtTable = New DataTable
            ' The columns are added without a type, so they hold strings. SelectedValue for the
            ' placeholder is therefore "0", not the integer 0.
            dtTable.Columns.Add("DisplayMember")
            dtTable.Columns.Add("ValueMember")


            drNewRow = dtTable.NewRow

            drNewRow.Item("DisplayMember") = "Select Equipment"
            drNewRow.Item("ValueMember") = 0
            dtTable.Rows.Add(drNewRow)


            For Each drRow In dsDataSet.Tables(0).Rows
                drNewRow = dtTable.NewRow
                drNewRow.Item("DisplayMember") = drRow.Item("EquipmentName")
                drNewRow.Item("ValueMember") = drRow.Item("EquipmentId")
                dtTable.Rows.Add(drNewRow)
            Next

            ' DataSource is cleared first because Items.Clear throws while a data source is bound.
            cmbObj.DataSource = Nothing
            cmbObj.Items.Clear()
            cmbObj.DataSource = dtTable

            cmbObj.ValueMember = "ValueMember"
            cmbObj.DisplayMember = "DisplayMember"
            ' Selecting index 0 shows the placeholder row. This needs DataSource and the member
            ' names to be set first.
            cmbObj.SelectedIndex = 0
            Return
        Catch ex As Exception
            Return
        Finally
            Conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Column 1 is passed through clsCryptography.Decrypt before display, and column 0 is converted
    ''' with CInt, so a null or non-numeric id throws and the catch leaves the list partly filled.
    ''' GetUserId and GetUserIdfromLoginName encrypt a name before comparing it with the stored
    ''' value.
    ''' </summary>
    Sub PopulateUserComboBox(ByVal cmbObj As ComboBox, ByVal strQuery As String, ByVal strSelectText As String)
        Try
            Conn = New SqlConnection(strConnectionString)
            Conn.Open()
            myCommand = New SqlCommand(strQuery, Conn)
            myReader = myCommand.ExecuteReader
            cmbObj.Items.Clear()
            cmbObj.Items.Add(New clsMyList(strSelectText, 0))
            While myReader.Read
                cmbObj.Items.Add(New clsMyList(clsCryptography.Decrypt(myReader(1)), CInt(myReader(0))))
            End While
            myReader.Close()
            myCommand.Dispose()
            Return
        Catch ex As Exception
            Return
        Finally
            Conn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' obj list box to be filled
    ''' store procedure name
    ''' </summary>
    Sub PopulateListBox(ByVal cmbObj As ListBox, ByVal strWhereClause As String)
        ' Unlike the combo routines, this always passes strWhereClause as the single @WhereClause
        ' parameter, even when it contains commas, and adds no placeholder item. Items use column
        ' 1 as text and CInt of column 0 as value.
        Try
            Conn = New SqlConnection(strConnectionString)
            Conn.Open()
            strQuery = "Execute " + GetProcedureName(cmbObj) + " @WhereClause"
            myCommand = New SqlCommand(strQuery, Conn)
            myCommand.Parameters.AddWithValue("@WhereClause", strWhereClause & "")
            myReader = myCommand.ExecuteReader
            cmbObj.Items.Clear()
            i = 0
            While myReader.Read
                cmbObj.Items.Add(New clsMyList(myReader(1), CInt(myReader(0))))
                i += 1
            End While
            myReader.Close()
            myCommand.Dispose()
            Return
        Catch ex As Exception
            Return
        Finally
            Conn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' obj list box to be filled
    ''' store procedure name
    ''' </summary>
    Sub PopulateListBox(ByVal cmbObj As ListBox)
        ' Runs the procedure chosen by GetProcedureName(ListBox) with no arguments and adds no
        ' placeholder item.
        Try
            Conn = New SqlConnection(strConnectionString)
            Conn.Open()
            strQuery = "Execute " + GetProcedureName(cmbObj)
            myCommand = New SqlCommand(strQuery, Conn)
            myReader = myCommand.ExecuteReader
            cmbObj.Items.Clear()
            i = 0
            While myReader.Read
                cmbObj.Items.Add(New clsMyList(myReader(1), CInt(myReader(0))))
                i += 1
            End While
            myReader.Close()
            myCommand.Dispose()
            Return
        Catch ex As Exception
            Return
        Finally
            Conn.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Maps a combo's Name to the stored procedure that fills it and, as a side effect, sets
    ''' strComboSelectText. An unrecognised name returns "" and leaves the placeholder text
    ''' unchanged. Two names share the category procedure, and two share the user-group procedure.
    ''' </summary>
    Public Function GetProcedureName(ByVal cmbObj As ComboBox) As String
        GetProcedureName = ""
        If (cmbObj.Name = "cmbDeviceType") Then
            GetProcedureName = "DeviceType_Populate"
            strComboSelectText = "Select Device Type"
        ElseIf (cmbObj.Name = "cmbLedgerName") Then
            GetProcedureName = "LedgerMasterLedgerName_Populate"
            strComboSelectText = "Select Name"
        ElseIf (cmbObj.Name = "cmbProductName") Then
            GetProcedureName = "ProductMasterProductName_Populate"
            strComboSelectText = "Select Product Name"
        ElseIf (cmbObj.Name = "cmbCategoryName" Or cmbObj.Name = "cmbCategory") Then
            GetProcedureName = "ProductCategory_Populate"
            strComboSelectText = "Select Category Name"
        ElseIf (cmbObj.Name = "cmbMachineDeviceName") Then
            GetProcedureName = "MachineMasterDeviceName_Populate"
            strComboSelectText = "Select Device Name"
        ElseIf (cmbObj.Name = "cmbUnitId") Then
            GetProcedureName = "UnitMaster_ListData"
            strComboSelectText = "Select Unit Name"
        ElseIf (cmbObj.Name = "cmbTankName") Then
            GetProcedureName = "TankMaster_Populate"
            strComboSelectText = "Select Tank Name"
        ElseIf (cmbObj.Name = "cmbDeviceMaster") Then
            GetProcedureName = "DeviceMaster_Search"
            strComboSelectText = "Select Device Name"
        ElseIf (cmbObj.Name = "cmbProcessName") Then
            GetProcedureName = "ProcessMaster_Search"
            strComboSelectText = "Select Process Name"
        ElseIf (cmbObj.Name = "cmbRecipeName") Then
            GetProcedureName = "RecipeMaster_Search"
            strComboSelectText = "Select Recipe Name"
        ElseIf (cmbObj.Name = "cmbUserGroup" Or cmbObj.Name = "cmbUserGroupId") Then
            GetProcedureName = "UserGroup_Search"
            strComboSelectText = "Select Group Name"
        ElseIf (cmbObj.Name = "cmbClientName") Then
            GetProcedureName = "LedgerMaster_Search"
            strComboSelectText = "Select Client Name"
        ElseIf (cmbObj.Name = "cmbDeviceName") Then
            GetProcedureName = "DeviceMaster_Populate"
            strComboSelectText = "Select Device Name"
        ElseIf (cmbObj.Name = "cmbReportLabel") Then
            GetProcedureName = "ReportMaster_Populate"
            strComboSelectText = "Select Report Label"
        ElseIf (cmbObj.Name = "cmbDeviceTypeGroup") Then
            GetProcedureName = "DeviceTypeGroup_Populate"
            strComboSelectText = "Select Device Group Type"
        End If
    End Function


    ''' <summary>
    ''' This overload sets no placeholder text. lstAccessibleDevice and lstDeviceName both map to
    ''' DeviceMaster_Populate.
    ''' </summary>
    Public Function GetProcedureName(ByVal cmbObj As ListBox) As String
        GetProcedureName = ""
        If (cmbObj.Name = "lstAccessibleDevice") Then
            GetProcedureName = "DeviceMaster_Populate"
        ElseIf (cmbObj.Name = "lstDeviceName") Then
            GetProcedureName = "DeviceMaster_Populate"
        ElseIf (cmbObj.Name = "lstLoginName") Then
            GetProcedureName = "LoginName_Populate"
        End If
    End Function


    ''' <summary>
    ''' All delays are in milliseconds. AutoPopDelay and InitialDelay are assigned after
    ''' AutomaticDelay, so the values that AutomaticDelay derives for them are replaced by 5000 and
    ''' 500.
    ''' </summary>
    Public Sub SetToolTip(ByVal tpToolTip As ToolTip)
        tpToolTip.ShowAlways = True
        tpToolTip.ReshowDelay = 50
        tpToolTip.AutomaticDelay = 0
        tpToolTip.AutoPopDelay = 5000
        tpToolTip.InitialDelay = 500
    End Sub

    ''' <summary>
    ''' Looks up DeviceId for a DeviceMasterId. The id is a Long, so joining it into the SQL text
    ''' adds only digits. The result is 0 when no row matches, the column is null, or any exception
    ''' occurs. With several rows, the last one read wins.
    ''' </summary>
    Function GetDeviceId(ByVal intDeviceMasterId As Long) As Long
        Try
            Conn = New SqlConnection(strConnectionString)
            Conn.Open()
            strQuery = "Select DeviceId from DeviceMaster Where  DeviceMasterId = " & intDeviceMasterId & ""

            myCommand = New SqlCommand(strQuery, Conn)
            myReader = myCommand.ExecuteReader
            GetDeviceId = 0

            While myReader.Read
                GetDeviceId = IIf(IsDBNull(myReader("DeviceId")), 0, myReader("DeviceId"))
            End While
            myReader.Close()
            myCommand.Dispose()
        Catch ex As Exception

        Finally
            Conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' The name is encrypted before the comparison, so the match is made against the stored
    ''' LoginName value. The result is 0 when nothing matches or the lookup fails.
    ''' </summary>
    Function GetUserId(ByVal strName As String) As Long
        Try
            Conn = New SqlConnection(strConnectionString)
            Conn.Open()
            strQuery = "Select UserId from UserMaster Where  LoginName =@LoginName"
            myCommand = New SqlCommand(strQuery, Conn)
            myCommand.Parameters.AddWithValue("@LoginName", clsCryptography.Encrypt(strName) & "")
            myReader = myCommand.ExecuteReader
            GetUserId = 0

            While myReader.Read
                GetUserId = IIf(IsDBNull(myReader("UserId")), 0, myReader("UserId"))
            End While
            myReader.Close()
            myCommand.Dispose()
        Catch ex As Exception

        Finally
            Conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Copies ApplicationSetup into module-wide variables, with the last row winning. CompanyName,
    ''' HeaderNote, FooterNote and ReportDisplayDateTime have "" appended, so nulls become empty
    ''' strings. CompanyCode, CompanyAlias and LogOutTime are assigned directly. If CompanyCode is
    ''' null, for example, the conversion throws and the header, footer and later values stay as
    ''' they were.
    ''' </summary>
    Sub GetApplicationSetup()
        Try
            Conn = New SqlConnection(strConnectionString)
            Conn.Open()
            strQuery = "Select * from ApplicationSetup"
            myCommand = New SqlCommand(strQuery, Conn)
            myReader = myCommand.ExecuteReader
            While myReader.Read
                strCompanyName = myReader("CompanyName") & ""
                strCompanyCode = myReader("CompanyCode")
                strHeaderNote = myReader("HeaderNote") & ""
                strFooterNote = myReader("FooterNote") & ""
                strReportDisplayDateTime = myReader("ReportDisplayDateTime") & ""
                strCompanyAlias = myReader("CompanyAlias")
                intLogOutTime = myReader("LogOutTime")
            End While
            myReader.Close()
            myCommand.Dispose()
            Return
        Catch ex As Exception
            Return
        Finally
            Conn.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Lists ProjectSearch entries of one SearchType in SearchName order, with no placeholder item.
    ''' Each item carries the SearchCode that InitializeGrid and PopulateFilter query by.
    ''' </summary>
    Sub PopulateReportComboBox(ByVal cmbObj As ComboBox, ByVal strSearchType As String)
        Try
            Conn = New SqlConnection(strConnectionString)
            Conn.Open()

            strQuery = "Select SearchName,SearchCode from ProjectSearch Where SearchType=@SearchType Order By SearchName"
            myCommand = New SqlCommand(strQuery, Conn)
            myCommand.Parameters.AddWithValue("@SearchType", strSearchType & "")
            myReader = myCommand.ExecuteReader
            cmbObj.Items.Clear()
            While myReader.Read
                cmbObj.Items.Add(New clsMyListText(myReader("SearchName"), myReader("SearchCode")))
            End While
            myReader.Close()
            myCommand.Dispose()
            Return
        Catch ex As Exception
            Return
        Finally
            Conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the SearchFilter text of the matching ProjectSearch row. This is a comma-separated
    ''' list of entries whose second @-separated part is the text shown. For example, "Name@Customer
    ''' Name,City@City" yields the items "", "Customer Name" and "City". An entry without @ throws
    ''' and stops the list at that point.
    ''' </summary>
    Sub PopulateFilter(ByVal cmbObj As ComboBox, ByVal strSearchCode As String)
        Dim sqlConn As New SqlConnection
        Try
            Conn = New SqlConnection(strConnectionString)
            Conn.Open()
            myCommand = New SqlCommand
            myCommand.Connection = Conn
            myCommand.CommandText = "Select * from ProjectSearch Where SearchCode=@SearchCode"
            myCommand.Parameters.AddWithValue("@SearchCode", strSearchCode & "")
            myReader = myCommand.ExecuteReader()
            myCommand.Dispose()
            cmbObj.Items.Clear()
            ' A blank first item lets the user choose no filter.
            cmbObj.Items.Add("")
            Dim x As Integer

            Dim myTextArray() As String
            Dim myTextInnerArray() As String
            While myReader.Read
                myTextInnerArray = myReader("SearchFilter").ToString().Split(",")
                For x = 0 To UBound(myTextInnerArray)
                    myTextArray = myTextInnerArray(x).ToString().Split("@")
                    cmbObj.Items.Add(myTextArray(1))
                Next
            End While
            myReader.Close()
            Return
        Catch ex As Exception
            Return
        Finally
            Conn.Close()
        End Try
    End Sub

    Function GetUserIdfromLoginName(ByVal strLoginName As String) As Long
        Try
            ' The result is set to 0 before the query. If a null UserId makes the conversion
            ' throw, the catch returns that 0.
            GetUserIdfromLoginName = 0
            Conn = New SqlConnection(strConnectionString)
            Conn.Open()
            strQuery = "Select UserId from UserMaster Where LoginName= @LoginName"
            myCommand = New SqlCommand(strQuery, Conn)
            myCommand.Parameters.AddWithValue("@LoginName", clsCryptography.Encrypt(strLoginName) & "")
            myReader = myCommand.ExecuteReader
            While myReader.Read
                GetUserIdfromLoginName = myReader("UserId")
            End While
            myReader.Close()
            myCommand.Dispose()
        Catch ex As Exception

        Finally
            Conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' strWhereClause is appended raw after the procedure name, so it must be a valid argument list
    ''' or an empty string. Items are keyed by ParameterLavelId and no placeholder is added.
    ''' </summary>
    Sub PopulateParameterLavelComboBox(ByVal cmbObj As ComboBox, ByVal strWhereClause As String)
        Try
            Conn = New SqlConnection(strConnectionString)
            Conn.Open()
            strQuery = "Execute ParameterLavel_Populate " + strWhereClause
            myCommand = New SqlCommand(strQuery, Conn)
            myReader = myCommand.ExecuteReader
            cmbObj.Items.Clear()
            While myReader.Read
                cmbObj.Items.Add(New clsMyListText(myReader("ParameterLavelName"), myReader("ParameterLavelId")))
            End While
            myReader.Close()
            myCommand.Dispose()
            Return
        Catch ex As Exception
            Return
        Finally
            Conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Offers a fixed list of COM1 to COM20, each with its port number as value, after a "Select"
    ''' placeholder with value 0. The list does not depend on the ports present.
    ''' </summary>
    Public Sub PopulateCommPortComboBox(ByVal cmbObj As ComboBox)
        Try
            cmbObj.Items.Clear()
            cmbObj.Items.Add(New clsMyList("Select", 0))
            cmbObj.Items.Add(New clsMyList("COM1", 1))
            cmbObj.Items.Add(New clsMyList("COM2", 2))
            cmbObj.Items.Add(New clsMyList("COM3", 3))
            cmbObj.Items.Add(New clsMyList("COM4", 4))
            cmbObj.Items.Add(New clsMyList("COM5", 5))
            cmbObj.Items.Add(New clsMyList("COM6", 6))
            cmbObj.Items.Add(New clsMyList("COM7", 7))
            cmbObj.Items.Add(New clsMyList("COM8", 8))
            cmbObj.Items.Add(New clsMyList("COM9", 9))
            cmbObj.Items.Add(New clsMyList("COM10", 10))
            cmbObj.Items.Add(New clsMyList("COM11", 11))
            cmbObj.Items.Add(New clsMyList("COM12", 12))
            cmbObj.Items.Add(New clsMyList("COM13", 13))
            cmbObj.Items.Add(New clsMyList("COM14", 14))
            cmbObj.Items.Add(New clsMyList("COM15", 15))
            cmbObj.Items.Add(New clsMyList("COM16", 16))
            cmbObj.Items.Add(New clsMyList("COM17", 17))
            cmbObj.Items.Add(New clsMyList("COM18", 18))
            cmbObj.Items.Add(New clsMyList("COM19", 19))
            cmbObj.Items.Add(New clsMyList("COM20", 20))
            cmbObj.SelectedIndex = 0
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Values here are strings, so the "Select" placeholder carries "0" rather than 0. Callers
    ''' reading the value must expect "None", "Even" or "Odd" as text.
    ''' </summary>
    Public Sub PopulateParityComboBox(ByVal cmbObj As ComboBox)
        Try
            cmbObj.Items.Clear()
            cmbObj.Items.Add(New clsMyList("Select", "0", ""))
            cmbObj.Items.Add(New clsMyList("None", "None", ""))
            cmbObj.Items.Add(New clsMyList("Even", "Even", ""))
            cmbObj.Items.Add(New clsMyList("Odd", "Odd", ""))
            cmbObj.SelectedIndex = CInt("0")
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Each baud rate's value equals its displayed number. The "Select" placeholder with value 0 is
    ''' selected at the start.
    ''' </summary>
    Public Sub PopulateBaudRateComboBox(ByVal cmbObj As ComboBox)
        Try
            cmbObj.Items.Clear()
            cmbObj.Items.Add(New clsMyList("Select", 0))
            cmbObj.Items.Add(New clsMyList("2400", 2400))
            cmbObj.Items.Add(New clsMyList("4800", 4800))
            cmbObj.Items.Add(New clsMyList("9600", 9600))
            cmbObj.Items.Add(New clsMyList("14400", 14400))
            cmbObj.Items.Add(New clsMyList("19200", 19200))
            cmbObj.Items.Add(New clsMyList("38400", 38400))
            cmbObj.Items.Add(New clsMyList("57600", 57600))
            cmbObj.Items.Add(New clsMyList("115200", 115200))
            cmbObj.Items.Add(New clsMyList("230400", 230400))
            cmbObj.Items.Add(New clsMyList("460800", 460800))
            cmbObj.Items.Add(New clsMyList("921600", 921600))
            cmbObj.SelectedIndex = 0
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Offers data bits 4 to 8, each valued by its own number, after a placeholder valued 0.
    ''' </summary>
    Public Sub PopulateDataBitsComboBox(ByVal cmbObj As ComboBox)
        Try
            cmbObj.Items.Clear()
            cmbObj.Items.Add(New clsMyList("Select", 0))
            cmbObj.Items.Add(New clsMyList("4", 4))
            cmbObj.Items.Add(New clsMyList("5", 5))
            cmbObj.Items.Add(New clsMyList("6", 6))
            cmbObj.Items.Add(New clsMyList("7", 7))
            cmbObj.Items.Add(New clsMyList("8", 8))
            cmbObj.SelectedIndex = 0
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Offers stop bits 1 and 2, each valued by its own number, after a placeholder valued 0.
    ''' </summary>
    Public Sub PopulateStopBitsComboBox(ByVal cmbObj As ComboBox)
        Try
            cmbObj.Items.Clear()
            cmbObj.Items.Add(New clsMyList("Select", 0))
            cmbObj.Items.Add(New clsMyList("1", 1))
            cmbObj.Items.Add(New clsMyList("2", 2))
            cmbObj.SelectedIndex = 0
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs the query text as given and returns the first result table. If the query fails or
    ''' returns no result set, Tables(0) or the fill throws and the function returns Nothing, so
    ''' callers must check for Nothing.
    ''' </summary>
    Function GetDataset(ByVal strQuery As String) As DataTable
        Dim conn As New SqlConnection
        Try
            conn.ConnectionString = strConnectionString
            conn.Open()
            Dim dsDefault As New DataSet
            Dim sqlDap As New SqlDataAdapter(strQuery, conn)
            sqlDap.SelectCommand.CommandType = CommandType.Text
            sqlDap.Fill(dsDefault)
            Dim dtTable As DataTable
            dtTable = dsDefault.Tables(0)
            conn.Close()
            sqlDap.Dispose()
            dsDefault.Dispose()
            Return dtTable
        Catch ex As Exception
            Exit Function
        Finally
            conn.Close()
        End Try
    End Function
End Module
