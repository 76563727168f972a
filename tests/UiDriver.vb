''' <summary>
''' Runs the program's forms on one UI thread, as the program does, and answers the message boxes
''' they show: a test clicks a button and gets back the texts of the boxes that came up.
''' </summary>
Public Module UiDriver
    Private ctlUi As Control

    Private Sub Start()
        If ctlUi IsNot Nothing Then Return
        Dim evtReady As New ManualResetEvent(False)
        Dim thrUi As New Thread(Sub()
                                    ctlUi = New Control()
                                    ctlUi.CreateControl()
                                    evtReady.Set()
                                    Application.Run()
                                End Sub)
        thrUi.SetApartmentState(ApartmentState.STA)
        thrUi.IsBackground = True
        thrUi.Start()
        evtReady.WaitOne()
    End Sub

    Public Sub OnUi(ByVal actAction As Action)
        Start()
        ctlUi.Invoke(actAction)
    End Sub

    Public Function OnUi(Of T)(ByVal fnAction As Func(Of T)) As T
        Start()
        Return CType(ctlUi.Invoke(fnAction), T)
    End Function

    Private Function OpenForms() As Form()
        Do
            Try
                Return Application.OpenForms.Cast(Of Form)().ToArray()
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Function

    ''' <summary>
    ''' Waits until a visible form of that class name is open.
    ''' </summary>
    Public Function WaitForForm(ByVal strName As String) As Form
        Dim frmFound As Form = Nothing
        WaitFor(Function()
                    frmFound = OpenForms().FirstOrDefault(Function(f) f.GetType().Name = strName AndAlso Not f.IsDisposed AndAlso f.Visible)
                    Return frmFound IsNot Nothing
                End Function, "form " & strName)
        Return frmFound
    End Function

    Public Sub WaitFor(ByVal fnDone As Func(Of Boolean), ByVal strWhat As String, Optional ByVal intSeconds As Integer = 60)
        Dim dtLimit As Date = Now.AddSeconds(intSeconds)
        Do Until fnDone()
            If Now > dtLimit Then Throw New TimeoutException("Waited in vain for " & strWhat)
            Thread.Sleep(50)
        Loop
    End Sub

    Public Function Control(Of T As Control)(ByVal frmForm As Form, ByVal strName As String) As T
        Return OnUi(Function() CType(frmForm.Controls.Find(strName, True)(0), T))
    End Function

    ''' <summary>
    ''' Clicks the named button on the UI thread and answers each message box that comes up while
    ''' its handler runs with the next of the answers (OK when they run out).
    ''' </summary>
    Public Function Click(ByVal frmForm As Form, ByVal strButton As String, ByVal ParamArray strAnswers() As String) As List(Of String)
        Dim btnButton As Button = Control(Of Button)(frmForm, strButton)
        Return Run(Sub() btnButton.PerformClick(), strAnswers)
    End Function

    ''' <summary>
    ''' Starts the action on the UI thread and answers message boxes until it has returned.
    ''' </summary>
    Public Function Run(ByVal actAction As Action, ByVal ParamArray strAnswers() As String) As List(Of String)
        Dim blnDone As Boolean = False
        Dim exFault As Exception = Nothing
        Start()
        ctlUi.BeginInvoke(New Action(Sub()
                                         Try
                                             actAction()
                                         Catch ex As Exception
                                             exFault = ex
                                         Finally
                                             blnDone = True
                                         End Try
                                     End Sub))
        Dim lstSeen As List(Of String) = AnswerUntil(Function(l) blnDone, strAnswers)
        If exFault IsNot Nothing Then Throw New Exception("The handler threw", exFault)
        Return lstSeen
    End Function

    ''' <summary>
    ''' Answers message boxes and file dialogs, from any thread, until the condition on the texts
    ''' seen holds and none is open.
    ''' </summary>
    Public Function AnswerUntil(ByVal fnDone As Func(Of List(Of String), Boolean), ByVal ParamArray strAnswers() As String) As List(Of String)
        Dim lstSeen As New List(Of String)
        Dim dtLimit As Date = Now.AddSeconds(120)
        Do
            Dim frmBox As Form = OpenForms().FirstOrDefault(Function(f) (f.GetType().Name = "MessageBoxForm" OrElse f.GetType().Name = "DialogForm") AndAlso f.Visible AndAlso Not f.IsDisposed)
            If frmBox IsNot Nothing AndAlso frmBox.GetType().Name = "DialogForm" Then
                ' A file dialog: the next answer is the file name to give it.
                Dim objDialog As Object = frmBox.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmBox)
                Dim strFile As String = strAnswers(lstSeen.Count)
                lstSeen.Add(CStr(objDialog.GetType().GetProperty("Title").GetValue(objDialog)))
                frmBox.Invoke(New Action(Sub()
                                             CType(GetField(objDialog, "fileNameComboBox"), ComboBox).Text = strFile
                                             CType(GetField(objDialog, "openSaveButton"), Button).PerformClick()
                                         End Sub))
                WaitFor(Function() Not frmBox.Visible OrElse frmBox.IsDisposed, "the file dialog to close")
            ElseIf frmBox IsNot Nothing Then
                Dim strAnswer As String = If(lstSeen.Count < strAnswers.Length, strAnswers(lstSeen.Count), "OK")
                lstSeen.Add(CStr(frmBox.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmBox)))
                frmBox.Invoke(New Action(Sub()
                                             Dim btnAnswer As Button = frmBox.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = strAnswer)
                                             btnAnswer.PerformClick()
                                         End Sub))
                WaitFor(Function() Not frmBox.Visible OrElse frmBox.IsDisposed, "the message box to close")
            ElseIf fnDone(lstSeen) Then
                Exit Do
            End If
            If Now > dtLimit Then Throw New TimeoutException("Still running; messages: " & String.Join(" | ", lstSeen))
            Thread.Sleep(50)
        Loop
        Return lstSeen
    End Function

    Private Function GetField(ByVal objOwner As Object, ByVal strField As String) As Object
        Dim typOwner As Type = objOwner.GetType()
        Do Until typOwner.GetField(strField, BindingFlags.NonPublic Or BindingFlags.Instance) IsNot Nothing
            typOwner = typOwner.BaseType
        Loop
        Return typOwner.GetField(strField, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objOwner)
    End Function

    ''' <summary>
    ''' Calls a handler of the form the way the program's own code calls it, handler(Nothing,
    ''' Nothing), for a control that is hidden.
    ''' </summary>
    Public Function CallHandler(ByVal frmForm As Form, ByVal strHandler As String, ByVal ParamArray strAnswers() As String) As List(Of String)
        Dim miHandler As MethodInfo = frmForm.GetType().GetMethod(strHandler, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
        Return Run(Sub() miHandler.Invoke(frmForm, New Object() {Nothing, Nothing}), strAnswers)
    End Function

    ''' <summary>
    ''' Clicks a menu or toolbar item of the form, found by name among its tool strips.

    ''' </summary>
    Public Function ClickMenu(ByVal frmForm As Form, ByVal strItem As String, ByVal ParamArray strAnswers() As String) As List(Of String)
        Dim tsiItem As ToolStripItem = OnUi(Function() FindItem(frmForm.Controls.OfType(Of ToolStrip)().SelectMany(Function(ts) ts.Items.Cast(Of ToolStripItem)()), strItem))
        Return Run(Sub() tsiItem.PerformClick(), strAnswers)
    End Function

    Private Function FindItem(ByVal lstItems As IEnumerable(Of ToolStripItem), ByVal strName As String) As ToolStripItem
        For Each tsiItem As ToolStripItem In lstItems
            If tsiItem.Name = strName Then Return tsiItem
            If TypeOf tsiItem Is ToolStripDropDownItem Then
                Dim tsiFound As ToolStripItem = FindItem(CType(tsiItem, ToolStripDropDownItem).DropDownItems.Cast(Of ToolStripItem)(), strName)
                If tsiFound IsNot Nothing Then Return tsiFound
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The program's own start: the main form that My.MyApplication makes.
    ''' </summary>
    Public Sub StartProgram()
        OnUi(Sub() Call New SplashScreen().Show())
    End Sub

    ''' <summary>
    ''' Starts the program with the Server.ini in place and logs in with the test's pair.
    ''' </summary>
    Public Function LogIn() As Form
        StartProgram()
        Dim frmLogin As Form = WaitForForm("LoginForm")
        OnUi(Sub()
                 Control(Of TextBox)(frmLogin, "txtLoginName").Text = TestServer.LoginName
                 Control(Of TextBox)(frmLogin, "txtUserPassword").Text = TestServer.LoginPassword
             End Sub)
        Click(frmLogin, "cmdLogin")
        Return WaitForForm("MDIParent1")
    End Function

    ''' <summary>
    ''' Disposes every form the test opened, without closing them: the login and main windows end
    ''' the process when they close.
    ''' </summary>
    Public Sub DisposeForms()
        OnUi(Sub()
                 For Each frmForm As Form In OpenForms()
                     frmForm.Dispose()
                 Next
             End Sub)
    End Sub
End Module
