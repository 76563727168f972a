Imports System.Data
Imports System.Data.Odbc
Imports System.Windows.Forms
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports System.Management

'declares the class clsgeneralfunctions to the namespace databasemanagementapp
''' <summary>
''' The class holds no instance fields, so any instance can be shared by all forms.
''' </summary>
Public Class clsGeneralFunction

    'declares the constant mcifudge is set to 4
    Private Const mciFudge As Integer = 4
     
    'this funcion searches a given string in a given list with position number
    Public Const CB_FINDSTRING As Long = &H14C
    'this constant is used for settting the list in a combobox as visible
    Public Const CB_SHOWDROPDOWN As Long = &H14F

    'this declaration is used for calling in sendmessage function
    Declare Function SendMessageStr Lib "user32" Alias "SendMessageA" (ByVal hwnd As Long, ByVal wMsg As Long, ByVal wParam As Long, ByVal lParam As String) As Long

    'it takes the datetime argument(translstrdateang the long date into short date)
    Public Function FormatGridDate(ByVal strdate As Date) As String
        ' The month part is the abbreviation for the current culture.
        FormatGridDate = Convert.ToDateTime(strdate).ToString("dd-MMM-yyyy")
    End Function

    'it takes the string argument(it replaces the doubled quotation marks with a single one in the gridview)
    Public Function ReplaceGridDisplayStr(ByVal str As String) As String
        ' Trim of Nothing gives "", so Nothing and blank input both return a single space, not an
        ' empty string.
        If Trim(str) = "" Or str = Nothing Then
            ReplaceGridDisplayStr = " "
            Exit Function
        Else
            ' This reverses quote doubling: O''Neil shows as O'Neil.
            ReplaceGridDisplayStr = Replace(Trim(str), "''", "'")
        End If
    End Function

    'it takes the date argument(it translates the short date into long datein grid)
    Public Function FormatGridNullableDate(ByVal strdate As String) As String
        ' Blank input returns Nothing. Other text is parsed by CDate under the current culture,
        ' and unparseable text raises an error.
        If Trim(strdate) = "" Then
            Return Nothing
        Else
            Return CDate(strdate).ToString("dd-MMM-yyyy")
        End If
    End Function

    'it takes string value as argument and formats it as a number with two decimals
    Public Function GridTranslateNumber(ByVal strValue As String) As String
        ' The result has two decimals, no thousands separator and a minus sign for negatives; the
        ' leading zero follows regional settings. "1234.5" gives "1234.50", and non-numeric text
        ' raises an error.
        GridTranslateNumber = FormatNumber(strValue, 2, , TriState.False, TriState.False)
    End Function

    'it takes string as the argument(it capitalises the first character of each word) can be used in group name and names
    Public Function TitleCase(ByVal InString As String) As String
        Dim NewWord As Boolean
        Dim Index As Short
        ' Empty input comes back as a single space.
        If InString = "" Then InString = " "
        ' Quotes are doubled before casing, so the result carries doubled quotes: "o'neil smith"
        ' becomes "O''neil Smith".
        InString = Replace(InString, "'", "''")
        NewWord = True
        TitleCase = ""
        For Index = 1 To Len(InString)
            If NewWord Then
                TitleCase = TitleCase & UCase(Mid(InString, Index, 1))
                NewWord = False
            Else
                TitleCase = TitleCase & LCase(Mid(InString, Index, 1))
                ' A new word starts only after a space or a line feed; a letter after a hyphen or
                ' quote stays lower case.
                If Mid(InString, Index, 1) = " " Then NewWord = True
                If Mid(InString, Index, 1) = vbLf Then NewWord = True
            End If
        Next
    End Function

    'it takes a string as argument(as the name suggest only the first charcter of words will be capital)
    Public Function MakeInitCapital(ByVal strToMakeInitCapital As String) As String
        Dim strInitCap As String
        Dim strRightPart As String
        Dim strFinal As String

        strInitCap = UCase(Left(strToMakeInitCapital, 1))
        ' An empty argument gives Mid a length of -1, which the runtime rejects. TitleCase1 never
        ' passes blank pieces.
        strRightPart = Mid(strToMakeInitCapital, 2, Len(strToMakeInitCapital) - 1)
        ' The trailing space separates words when TitleCase1 joins them. The rest of the word
        ' keeps its own case.
        strFinal = strInitCap + strRightPart + " "
        Return strFinal
    End Function

    'creates a dynamic array and stores the words in the string and returns the full string assigning capital letter for first charcter only (not for the full string like first function)
    Public Function TitleCase1(ByVal strToConvertTitleCase As String) As String
        Dim DynamicArray() As String
        Dim strEachElement As String

        Dim strFinal As String = ""
        ' Runs of spaces produce empty pieces that are skipped, so "ab   cd" becomes "Ab Cd".
        DynamicArray = Split(strToConvertTitleCase, " ")
        For Each strEachElement In DynamicArray
            If Not Trim(strEachElement) = "" Then
                strFinal = strFinal + MakeInitCapital(strEachElement)
            End If
        Next
        ' Trim removes the space MakeInitCapital adds after the last word.
        Return Trim(strFinal)
    End Function

    'either returns the months as year-year or as year-nextyear
    Public Function GetFinancialYear() As String
        Dim mIntMonth As Short
        Dim mIntYear As Short
        mIntMonth = CShort(Month(Now))
        mIntYear = CShort(Microsoft.VisualBasic.Right(CStr(Year(Now())), 2))
        Dim strFinYear As String
        ' The financial year runs April to March. In months 1 to 3 the previous year leads, as in
        ' "23-24"; from month 4 the current year leads, as in "24-25".
        If mIntMonth < 4 Then
            strFinYear = Microsoft.VisualBasic.Right(CStr(Year(DateAdd("YYYY", -1, Now))), 2) & "-" & CStr(mIntYear)
        Else
            strFinYear = CStr(mIntYear) & "-" & Microsoft.VisualBasic.Right(CStr(Year(DateAdd("YYYY", 1, Now))), 2)
        End If
        Return strFinYear
    End Function

    'it takes the string and replaces the single quotation mark
    Public Function ReplaceDisplayStr(ByVal str As String) As String
        If Trim(str) = "" Or str = Nothing Then
            ReplaceDisplayStr = " "
            Exit Function
        Else
            ReplaceDisplayStr = Replace(Trim(str), "''", "'")
        End If
    End Function

    'find the datetime and converts into short custom date
    Public Function FormatDate(ByVal strdate As Date, Optional ByVal FormatStr As String = "dd-MMM-yyyy") As String
        FormatDate = Convert.ToDateTime(strdate).ToString(FormatStr)
    End Function

    'translates the date into short date with the default format of dd-mmm-yyyy 
    Public Function FormatNullableDate(ByVal strdate As String) As String
        If Trim(strdate) = "" Then
            Return Nothing
        Else
            Return CDate(strdate).ToString("dd-MMM-yyyy")
        End If
    End Function

    'function returns a string as erp sysytem without no arguments
    Public Function title() As String
        title = ":: EvteVia Corporation ERP System ::"
    End Function

    'function returns the apppath of a current assembly called
    Public Function GetAppPath() As String
        Dim i As Integer
        Dim strAppPath As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        i = strAppPath.Length - 1
        ' This walks back to the last backslash, so the folder is returned without a trailing
        ' separator.
        While strAppPath.Substring(i, 1) <> "\"
            i = i - 1
        End While
        strAppPath = strAppPath.Substring(0, i)

        Return strAppPath
    End Function

    'function returns apppath for the current appdomain path of his current assembly
    Public Function App_Path() As String
        App_Path = System.AppDomain.CurrentDomain.BaseDirectory
    End Function

    'function returns a new odbcdataadaptercalled from odbcconnection function returns a table by getting the query string
    Public Function GetDataAdeptor(ByVal QueryString As String) As OdbcDataAdapter

        Dim DtAdeptor As New OdbcDataAdapter

        Try
            Dim ObjConnection As OdbcConnection

            ' The connection is opened here and left open inside the adapter; the caller owns it
            ' and must close it. Both catches keep the cause as InnerException.
            ObjConnection = OpenNewConnection()
            DtAdeptor = New OdbcDataAdapter(QueryString, ObjConnection)
            GetDataAdeptor = DtAdeptor

        Catch ex As OleDb.OleDbException
            Throw New Exception("Error Getting The Table", ex)

        Catch ex As Exception
            Throw New Exception("Error Getting The DataAdapter", ex)
        End Try

    End Function

    'function returns a new open connection using odbcconnection with the connstring and it is returned but throws an exception while connecting to database
    Public Function OpenNewConnection() As OdbcConnection
        ' This returns an already open connection that the caller must close. Open failures reach
        ' the caller.
        Dim conConn As New OdbcConnection(strConnectionString)
        Try
            conConn.Open()
            OpenNewConnection = conConn
        Catch err As Exception
            Throw err
        End Try

    End Function

    'function returns 0 as string or 0 number as string depends upon if isnothing,length(strvalue)
    Public Function TranslateNumber(ByVal strValue As String) As String


        If Not IsNothing(strValue) Then
            If Len(strValue) > 0 Then
                ' The Double is turned back into text, so "007.50" becomes "7.5". Text that CDbl
                ' cannot read raises an error; Nothing and empty both give "0".
                TranslateNumber = CDbl(strValue)
            Else
                TranslateNumber = "0"
            End If
        Else
            TranslateNumber = "0"
        End If


    End Function

    'name is self explained converts into rupees
    Public Function Rupee(ByVal FinalAmountAfterTax As String) As String
        Dim Crore, Lacs, thses, Hundred, Hundredthses As Double
        Dim Finalrupee() As String
        ReDim Finalrupee(20)
        Dim NumberVal As String
        Dim FinalAmtStr As Long
        Dim Zero() As String
        Dim Rupeecrore As String
        ReDim Zero(10)

        Rupeecrore = " "
        Finalrupee(1) = " One "
        Finalrupee(2) = " Two "
        Finalrupee(3) = " Three "
        Finalrupee(4) = " Four "
        Finalrupee(5) = " Five "
        Finalrupee(6) = " Six "
        Finalrupee(7) = " Seven "
        Finalrupee(8) = " Eight "
        Finalrupee(9) = " Nine "
        Finalrupee(10) = " Ten "
        Finalrupee(11) = " Eleven "
        Finalrupee(12) = " Twelve "
        Finalrupee(13) = " Thirteen "
        Finalrupee(14) = " Fourteen "
        Finalrupee(15) = " Fifteen "
        Finalrupee(16) = " Sixteen "
        Finalrupee(17) = " Seventeen "
        Finalrupee(18) = " Eighteen "
        Finalrupee(19) = " Nineteen "
        Finalrupee(20) = " Twenty "
        Zero(1) = " Ten "
        Zero(2) = " Twenty "
        Zero(3) = " Thirty "
        Zero(4) = " Forty "
        Zero(5) = " Fifty "
        Zero(6) = " Sixty "
        Zero(7) = " Seventy "
        Zero(8) = " Eighty "
        Zero(9) = " Ninety "
        Zero(10) = " Hundred "
        ' CLng rounds any paise to the nearest whole rupee. Text that Val cannot read counts as 0,
        ' which gives "Rupees  only" with no number words.
        FinalAmtStr = CLng(Val(FinalAmountAfterTax))
        ' The amount is split on the Indian scale: crore = 10,000,000, lakh = 100,000, then
        ' thousands, hundreds and the last two digits. For 12345678 this gives 1, 23, 45, 6 and
        ' 78.
        Crore = Int(FinalAmtStr / 10000000)
        Lacs = Int((FinalAmtStr - Crore * 10000000) / 100000)
        thses = Int((FinalAmtStr - (Crore * 10000000 + Lacs * 100000)) / 1000)
        Hundred = Int((FinalAmtStr - (Crore * 10000000 + Lacs * 100000 + thses * 1000)) / 100)
        Hundredthses = Int(FinalAmtStr - (Crore * 10000000 + Lacs * 100000 + thses * 1000 + Hundred * 100))
        NumberVal = Trim(Str(Crore))
        If Val(NumberVal) <= 20 And Val(NumberVal) > 0 Then
            Rupeecrore = Rupeecrore & Finalrupee(Val(NumberVal)) & " Crores "
        End If
        If Val(NumberVal) > 20 And Val(NumberVal) > 0 Then
            ' Above twenty, the first digit picks the tens word and the second digit the units
            ' word. Index 0 of Finalrupee is never set, so 30 adds only " Thirty ".
            Rupeecrore = Rupeecrore & Zero(Val(Mid(NumberVal, 1, 1))) & Finalrupee(Val(Mid(NumberVal, 2, 1))) & " Crores "
        End If

        NumberVal = Trim(Str(Lacs))

        If Val(NumberVal) <= 20 And Val(NumberVal) > 0 Then
            Rupeecrore = Rupeecrore & Finalrupee(Val(NumberVal)) & " Lacs "
        End If
        If Val(NumberVal) > 20 And Val(NumberVal) > 0 Then
            Rupeecrore = Rupeecrore & Zero(Val(Mid(NumberVal, 1, 1))) & Finalrupee(Val(Mid(NumberVal, 2, 1))) & " Lacs "
        End If

        NumberVal = Trim(Str(thses))
        If Val(NumberVal) <= 20 And Val(NumberVal) > 0 Then
            Rupeecrore = Rupeecrore & Finalrupee(Val(NumberVal)) & " Thousand "
        End If
        If Val(NumberVal) > 20 And Val(NumberVal) > 0 Then
            Rupeecrore = Rupeecrore & Zero(Val(Mid(NumberVal, 1, 1))) & Finalrupee(Val(Mid(NumberVal, 2, 1))) & " Thousand "
        End If

        NumberVal = Trim(Str(Hundred))
        If Val(NumberVal) <= 20 And Val(NumberVal) > 0 Then
            Rupeecrore = Rupeecrore & Finalrupee(Val(NumberVal)) & " Hundred "
        End If
        If Val(NumberVal) > 20 And Val(NumberVal) > 0 Then
            Rupeecrore = Rupeecrore & Zero(Val(Mid(NumberVal, 1, 1))) & Finalrupee(Val(Mid(NumberVal, 2, 1))) & " Hundred "
        End If

        NumberVal = Trim(Str(Hundredthses))
        If Val(NumberVal) <= 20 And Val(NumberVal) > 0 Then
            Rupeecrore = Rupeecrore & Finalrupee(Val(NumberVal))
        End If
        If Val(NumberVal) > 20 And Val(NumberVal) > 0 Then
            Rupeecrore = Rupeecrore & Zero(Val(Mid(NumberVal, 1, 1))) & Finalrupee(Val(Mid(NumberVal, 2, 1)))
        End If
        ' Only the outer spaces are trimmed, so words inside stay separated by two or more spaces.
        ' 12345678 reads One Crores, Twenty Three Lacs, Forty Five Thousand, Six Hundred, Seventy
        ' Eight.
        Rupee = "Rupees " + Trim(Rupeecrore) + " only"
    End Function

    'returns the dear sir please find the attched message of purchase order in string
    Public Function POMailMessage() As String
        POMailMessage = " Dear Sir," + vbCrLf + " Please Find attched Copy of Purchase Order"
    End Function


    'it takes two argumnets one is to get the mdiscalewidth and the form name(not mdichild form) and function gets the centered form to the parent mdiscalewidth
    Public Sub TB_CenterFormInMDI(ByVal mdi As Form, ByVal frm As Form)
        Dim iMDICenterX As Integer, iMDICenterY As Integer, iCX As Integer, iCY As Integer
        With frm
            ' Maximized or minimized forms are left where they are.
            If .WindowState = FormWindowState.Normal Then
                iCX = GetMDIScaleWidth(mdi)
                iCY = GetMDIScaleHeight(mdi)
                If iCX > 0 And iCY > 0 Then
                    ' The form is centred inside the area left after docked bars: an area of
                    ' 800×600 and a form of 500×300 give a top-left corner of (150, 150).
                    iMDICenterX = (iCX - .Width) \ 2
                    iMDICenterY = (iCY - .Height) \ 2
                    If iMDICenterX < 0 Then iMDICenterX = 0
                    If iMDICenterY < 0 Then iMDICenterY = 0
                    ' A form larger than the area is shrunk to fit and pinned to that edge.
                    If .Width > iCX Then
                        .Width = iCX
                        iMDICenterX = 0
                    End If
                    If .Height > iCY Then
                        .Height = iCY
                        iMDICenterY = 0
                    End If
                    .SetBounds(iMDICenterX, iMDICenterY, .Width, .Height)
                End If
            End If
        End With
    End Sub

    'it takes the mdi form as argument it returns the height of the passed form(mdiform)
    Public Function GetMDIScaleHeight(ByVal mdi As Form) As Integer
        Dim ctlX As Control
        Dim iHeight As Integer = mdi.ClientSize.Height
        For Each ctlX In mdi.Controls
            With ctlX
                If .GetContainerControl Is mdi Then
                    If (.Dock = DockStyle.Top) Or (.Dock = DockStyle.Bottom) Then
                        iHeight = iHeight - .Size.Height
                    End If
                End If
            End With
        Next
        ' Docked top and bottom bars are removed, then the 4-pixel mciFudge margin. A client
        ' height of 700 with 25- and 22-pixel bars gives 649.
        Return iHeight - mciFudge
    End Function

    'function sends the width by taking argument as mdiform
    Public Function GetMDIScaleWidth(ByVal mdi As Form) As Integer
        Dim ctlX As Control
        Dim iWidth As Integer = mdi.ClientSize.Width
        For Each ctlX In mdi.Controls
            With ctlX
                If .GetContainerControl Is mdi Then
                    If (.Dock = DockStyle.Left) Or (.Dock = DockStyle.Right) Then
                        iWidth = iWidth - .Size.Width
                    End If
                End If
            End With
        Next
        Return iWidth - mciFudge
    End Function

    'it takes two arguments one is cmbobj(combobox) obj and comboKeyevent(boolean)
    'Sets the String to match with the something (ex: best for a long list combo box) as user types in text.
    Public Sub ComboKeyDown(ByVal cmbobj As ComboBox, ByVal ComboKeyEvent As Boolean)
        Dim nMatch As Integer, sSearchString As String
        If (ComboKeyEvent = True) Then
            sSearchString = cmbobj.Text
            ' searches the matching String and selects it
            nMatch = cmbobj.FindString(sSearchString)
            If (nMatch >= 0) Then
                ComboKeyEvent = False
                cmbobj.SelectedIndex = nMatch
                ComboKeyEvent = True
                ' This highlights the completed tail after the typed text, so the next keystroke
                ' replaces it.
                cmbobj.Select(sSearchString.Length, cmbobj.Text.Length)
            End If

        End If
    End Sub

    'takes the form object as argment and returns the mouse icon as hand while using cusor click in the form controls
    Public Sub SetMouseIcon(ByVal frmActiveform As Form)
        Dim objlookControl As Object
        Dim intForCount As Integer
        Dim intForCount1 As Integer
        Dim objcol As Object
        ' Like LockOperation, only top-level controls and direct children of a GroupBox or Panel
        ' get the hand cursor.
        For Each objcol In frmActiveform.Controls
            For intForCount = 0 To frmActiveform.Controls.Count - 1
                objlookControl = frmActiveform.Controls(intForCount)
                If TypeOf (objlookControl) Is GroupBox Or TypeOf (objlookControl) Is Panel Then
                    For intForCount1 = 0 To frmActiveform.Controls(intForCount).Controls.Count - 1
                        Dim objgrp As Object
                        objgrp = frmActiveform.Controls(intForCount).Controls(intForCount1)
                        If TypeOf (objgrp) Is TextBox Or TypeOf (objgrp) Is ComboBox Or TypeOf (objgrp) Is DateTimePicker Or TypeOf (objgrp) Is CheckBox Or TypeOf (objgrp) Is Button Or TypeOf (objgrp) Is TabControl Then
                            frmActiveform.Controls(intForCount).Controls(intForCount1).Cursor = Cursors.Hand
                        End If
                    Next
                Else
                    If TypeOf (objlookControl) Is TextBox Or TypeOf (objlookControl) Is ComboBox Or TypeOf (objlookControl) Is DateTimePicker Or TypeOf (objlookControl) Is CheckBox Or TypeOf (objlookControl) Is Button Or TypeOf (objlookControl) Is TabControl Or TypeOf (objlookControl) Is ToolStrip Or TypeOf (objlookControl) Is ToolStripMenuItem Then
                        frmActiveform.Controls(intForCount).Cursor = Cursors.Hand
                    End If
                End If
            Next
        Next
    End Sub

    'enables or disables the input controls of the form, takes two arguments one is form and booleanvariable
    Public Function LockOperation(ByVal frmActiveform As Form, ByVal blnCmdLock As Boolean) As Integer
        Dim objlookControl As Object
        Dim intForCount As Integer
        Dim intForCount1 As Integer
        Dim objcol As Object
        ' The outer loop repeats the same pass once per top-level control, and the end result
        ' equals a single pass.
        For Each objcol In frmActiveform.Controls
            For intForCount = 0 To frmActiveform.Controls.Count - 1
                objlookControl = frmActiveform.Controls(intForCount)
                ' Only one level of nesting is reached. Children of a GroupBox or Panel are
                ' changed, but controls inside a TabControl or a deeper container are not.
                If TypeOf (objlookControl) Is GroupBox Or TypeOf (objlookControl) Is Panel Then
                    For intForCount1 = 0 To frmActiveform.Controls(intForCount).Controls.Count - 1
                        Dim objgrp As Object
                        objgrp = frmActiveform.Controls(intForCount).Controls(intForCount1)
                        If TypeOf (objgrp) Is TextBox Or TypeOf (objgrp) Is ComboBox Or TypeOf (objgrp) Is DateTimePicker Or TypeOf (objgrp) Is CheckBox Or TypeOf (objgrp) Is Button Then
                            ' Enabled is set to blnCmdLock itself, so True enables the inputs and
                            ' False disables them.
                            frmActiveform.Controls(intForCount).Controls(intForCount1).Enabled = blnCmdLock
                        End If
                    Next
                Else
                    If TypeOf (objlookControl) Is TextBox Or TypeOf (objlookControl) Is ComboBox Or TypeOf (objlookControl) Is DateTimePicker Or TypeOf (objlookControl) Is CheckBox Or TypeOf (objlookControl) Is Button Or TypeOf (objlookControl) Is ToolStripMenuItem Then
                        frmActiveform.Controls(intForCount).Enabled = blnCmdLock
                    End If
                End If
            Next
        Next
    End Function

    'enables or disables the add, save as, edit and delete buttons by comparing the user's group rights
    Public Sub SetGroupBasedOperationButtonStatus(ByVal frmActive As Object)
        'It takes the form name form the choice
        Dim strMenuChoice As String
        ' frmActive is late bound. It must expose GetMenuName and the four btnFrm buttons, or the
        ' call fails at run time.
        strMenuChoice = frmActive.GetMenuName()
        'Get the menu name of the form is passed and checks it with internal name of the menu
        If UBound(strUserMenuName) > 0 Then
            Dim lngForCounter As Long
            For lngForCounter = 0 To UBound(strUserMenuName)
                If strMenuChoice = strUserMenuName(lngForCounter) Then
                    '**************************CHECK THE PERMISSION AND MAKE ENABLE OR DISABLE AS PER THE VALUES
                    frmActive.btnFrmAdd.Enabled = Not blnUserAddRight(lngForCounter)
                    frmActive.btnFrmSaveAs.Enabled = Not blnUserAddRight(lngForCounter)
                    frmActive.btnFrmEdit.Enabled = Not blnUserEditRight(lngForCounter)
                    frmActive.btnFrmDelete.Enabled = Not blnUserDeleteRight(lngForCounter)

                    Exit For
                End If
            Next
        End If
    End Sub

    'function does the validation for the given control
    Public Function PerformValidation(ByVal varObj As Object, ByVal strMessage As String, Optional ByVal intLength As Integer = -1, Optional ByVal blnIsMandatory As Boolean = False, Optional ByVal blnIsNumericCheck As Boolean = False) As Boolean
        ' Checks run in a fixed order: mandatory, then maximum length, then numeric. Each failure
        ' shows an upper-case message, moves focus back to the control and returns False. True
        ' means every requested check passed.
        Dim intForCount As Integer
        Dim strValue As String = ""
        ' List Box
        Dim intForCount1 As Integer

        If TypeName(varObj) = "TextBox" Then
            strValue = varObj.Text
        ElseIf TypeName(varObj) = "DateTimePicker" Then
            If Not IsDBNull(varObj) Then
                ' The date is turned into text in the current culture, so this value is never
                ' blank.
                strValue = varObj.Value
            Else
                strValue = ""
            End If
        ElseIf TypeName(varObj) = "ComboBox" Then
            ' For a ComboBox, the default length of -1 checks only that an item is selected, and
            ' nothing after this runs. With a positive length, a mandatory combo only needs
            ' non-blank text and returns there, so the length and numeric checks are skipped.
            If intLength <= 0 Then
                If varObj.SelectedIndex = -1 Then
                    varObj.Focus()
                    MsgBox("PLEASE SELECT " & UCase(strMessage), MsgBoxStyle.Information)
                    Return False
                Else
                    Return True
                End If
            End If
            If blnIsMandatory Then
                If Len(Trim(varObj.Text)) <= 0 Then
                    varObj.Focus()
                    MsgBox("PLEASE SELECT OR TYPE " & UCase(strMessage), MsgBoxStyle.Information)
                    Return False
                Else
                    Return True
                End If

            Else
                strValue = varObj.Text & ""
            End If
        ElseIf TypeName(varObj) = "ListBox" Then
            If intLength <= 0 Then
                For intForCount1 = 0 To varObj.Items.Count - 1
                    If varObj.GetSelected(intForCount1) = True Then
                        Return True
                    End If
                Next
                varObj.Focus()
                MsgBox("PLEASE SELECT " & UCase(strMessage), MsgBoxStyle.Information)
                Return False
            End If
        Else
            ' Any other control type is validated as blank text, so marking it mandatory always
            ' fails.
            strValue = ""
        End If

        If blnIsMandatory Then
            If Trim(strValue) = "" Then
                MsgBox(UCase(strMessage) & " CANNOT BE BLANK".ToUpper, MsgBoxStyle.Information)
                varObj.Focus()

                Return False
            End If

        End If

        If intLength > 0 Then
            If Not Trim(strValue) = "" Then
                ' Length is measured after trimming, so surrounding spaces never count against
                ' intLength.
                If Len(Trim(strValue)) > intLength Then
                    MsgBox(UCase(strMessage) & " CANNOT BE MORE THAN " & CStr(intLength) & " characters".ToUpper, MsgBoxStyle.Information)
                    varObj.Focus()
                    Return False
                End If
            End If
        End If

        If blnIsNumericCheck Then
            If blnIsMandatory Then
                If IsNumeric(strValue) = False Then
                    MsgBox("PLEASE ENTER NUMERIC VALUE FOR " & UCase(strMessage) & " FIELD".ToUpper, MsgBoxStyle.Information)
                    varObj.Focus()
                    Return False
                End If
                If IsNumeric(strValue) = 0 Then
                    MsgBox("PLEASE ENTER NUMERIC VALUE FOR " & UCase(strMessage) & " FIELD".ToUpper, MsgBoxStyle.Information)
                    varObj.Focus()
                    Return False
                End If
            Else
                ' When the field is not mandatory, an empty value skips the numeric check, and any
                ' non-empty value must pass IsNumeric.
                If Len(strValue) > 0 Then
                    If IsNumeric(strValue) = False Then
                        MsgBox("PLEASE ENTER NUMERIC VALUE FOR " & UCase(strMessage) & " FIELD".ToUpper, MsgBoxStyle.Information)
                        varObj.Focus()
                        Return False
                    End If
                    If IsNumeric(strValue) = 0 Then
                        MsgBox("PLEASE ENTER NUMERIC VALUE FOR " & UCase(strMessage) & " FIELD".ToUpper, MsgBoxStyle.Information)
                        varObj.Focus()

                        Return False
                    End If
                End If
            End If
        End If


        Return True    ' Return The Value That The Input Checks Out
    End Function

    'the function replace the single quotation as four quotes
    Public Function ReplaceStr(ByVal str As String) As String
        ' Each quote becomes four, so O'Neil gives O''''Neil, while ReplaceStr1 gives O''Neil.
        ' Both trim first.
        ReplaceStr = Replace(Trim(str), "'", "''''")
    End Function

    'the function replace the single quotation as 2 quotes
    Public Function ReplaceStr1(ByVal str As String) As String
        ReplaceStr1 = Replace(Trim(str), "'", "''")
    End Function

    'it takes table strtablename,strfieldname,straddtional_condition as arguments and the function returns id of the maximum id in string argements
    Public Function GetMaxIdOfGivenTable(ByVal strTableName As String, ByVal strFieldName As String, Optional ByVal strClause As String = "") As Long
        Dim clsConn As New clsConnection
        Dim objConnection As New OdbcConnection(strConnectionString)
        objConnection.Open()

        Dim strQstr As String = "SELECT " & " MAX(" & strFieldName & ") " & " AS MaxId" & " FROM " & strTableName & " " & strClause
        Dim objOdbccmd As New OdbcCommand(strQstr, objConnection)
        Dim objOdbcReader As OdbcDataReader = objOdbccmd.ExecuteReader()
        While (objOdbcReader.Read())
            ' MAX over an empty table is NULL, which becomes 0.
            GetMaxIdOfGivenTable = IIf(IsDBNull(objOdbcReader("MaxId")), 0, objOdbcReader.Item("MaxId"))
        End While

        objOdbcReader.Close()
        objConnection.Close()
        Return GetMaxIdOfGivenTable
    End Function

    'it takes string strtablename,int strtableid,string strcoolumn name and table type boolean as arguments and it is used to the delete from given table
    Public Sub DeleteFromGivenTable(ByVal strTableName As String, ByVal lngTableId As Integer, ByVal strColumnName As String, Optional ByVal strTableType As Boolean = True)
        Dim clsConn As New clsConnection
        Dim objConnection As New OdbcConnection(strConnectionString)
        Dim strQuery As String

        Try
            'it generates a string for the query
            strQuery = "Delete From " + strTableName + " Where " + strColumnName + "=" + CStr(lngTableId)

            objConnection.Open()
            'AtDataaccumlative object takes the query and executes it
            Dim AtDataaccumulative As New OdbcCommand(strQuery, objConnection)

            AtDataaccumulative.CommandType = CommandType.Text
            AtDataaccumulative.ExecuteNonQuery()
            'closes
            objConnection.Close()

        Catch ex As Exception
            ' Errors are shown and not rethrown, so the caller cannot tell a failed delete from a
            ' successful one.
            MsgBox("Cannot Delete particular record", MsgBoxStyle.Critical, "Delete Operation Failed")
            objConnection.Close()
        End Try
    End Sub

    'function it takes form object,string object,string message as its argumnets returns the bolean
    Public Function PerfomaValidation(ByVal frmActiveform As Form, ByVal varObj As Object, ByVal strMessage As String) As Boolean
        ' Only a blank TextBox fails; any other control returns True, and unlike
        ' PerformValidation, focus is not moved.
        If TypeName(varObj) = "TextBox" Then
            If Len(Trim(varObj.Text)) <= 0 Then
                MsgBox("PLEASE ENTER " & UCase(strMessage), MsgBoxStyle.Information)
                Return False
            End If
        End If
        Return True
    End Function

    'it takes two arguments one is the combobox object  and integer variable as arguments and if the combobox items equals the itemdata in combobox it goes for the condition else select the combobox items for given index
    Public Function selectComboItem(ByVal cmbName As ComboBox, ByVal intPosition As Long)
        Dim intForCount As Long
        Dim objMyList As clsMyList
        For intForCount = 0 To cmbName.Items.Count - 1
            objMyList = cmbName.Items.Item(intForCount)
            ' Every item must be a clsMyList or the assignment fails. When nothing matches, the
            ' current selection stays; the return value is always "".
            If objMyList.ItemData = intPosition Then
                cmbName.SelectedIndex = intForCount
                Return ""
            End If
        Next
        Return ""
    End Function

    'it takes the combobox and the string position to be selected by compared to the combobox items text and if it matches it selects the given text in the combobox index
    Public Function selectComboItemText(ByVal cmbName As ComboBox, ByVal strPosition As String)
        Dim intForCount As Long
        Dim objMyList As clsMyList
        For intForCount = 0 To cmbName.Items.Count - 1
            objMyList = cmbName.Items.Item(intForCount)
            If objMyList.Name = strPosition Then
                cmbName.SelectedIndex = intForCount
                Return ""
            End If
        Next
        Return ""
    End Function

    'function returns the selected value in the combobox based on the selectedindex
    Public Function GetSelectedValue(ByVal cmbName As ComboBox) As Integer
        Dim objMyList As clsMyList
        ' An item must be selected: index -1 makes Items.Item raise an error.
        objMyList = cmbName.Items.Item(cmbName.SelectedIndex)
        Return objMyList.ItemData
    End Function

    'it takes the two arguments one is combobox and the keypadargument and the function is used for the autocomplete of the combobox as text entered in search based on the controls keydown 
    Public Sub AutoComplete(ByVal cbo As ComboBox, ByVal e As System.Windows.Forms.KeyEventArgs, Optional ByVal MatchList As Boolean = False)
        If cbo.Text = "" Then Exit Sub
        ' Backspace drops the last character before matching, so the search uses the shortened
        ' text.
        If e.KeyCode = Keys.Back Then cbo.Text = Mid(cbo.Text, 1, Len(cbo.Text) - 1)
        'Exit for these keycodes
        If e.KeyCode = Keys.Left Or _
           e.KeyCode = Keys.Right Or _
           e.KeyCode = Keys.Up Or _
           e.KeyCode = Keys.Down Or _
           e.KeyCode = Keys.Prior Or _
           e.KeyCode = Keys.Next Or _
           e.KeyCode = Keys.Home Or _
           e.KeyCode = Keys.End Then
            Exit Sub
        End If
        Dim i As Integer
        Dim bExit As Boolean

        ' Each pass looks for the first item that begins with the typed text. On a miss the last
        ' character is dropped and the search repeats. With items "Apple" and "Banana", typing
        ' "Apz" falls back to "Ap" and selects "Apple" with "ple" highlighted.
        Do
            Dim strSearchstring As String = cbo.Text
            i = cbo.FindString(strSearchstring)

            If i > -1 Then
                Dim strFoundItem As String = cbo.Items(i).ToString
                cbo.SelectedIndex = i
                cbo.SelectionStart = strSearchstring.Length
                cbo.SelectionLength = strFoundItem.Length
                bExit = True
            Else
                ' With one character and no match, the first item is selected, so the list must
                ' hold at least one item here.
                If strSearchstring.Length = 1 Or strSearchstring.Length = 0 Then
                    cbo.SelectedIndex = 0
                    cbo.SelectionStart = 0
                    cbo.SelectionLength = Len(cbo.Text)
                    bExit = True
                Else
                    ' MatchList True leaves unmatched text as typed instead of cutting it back.
                    If MatchList = True Then
                        bExit = True
                    Else
                        cbo.SelectionStart = strSearchstring.Length - 1
                        cbo.SelectionLength = strSearchstring.Length - 1
                        cbo.Text = Mid(cbo.Text, 1, Len(cbo.Text) - 1)
                    End If
                End If
            End If
        Loop Until bExit
    End Sub

End Class
