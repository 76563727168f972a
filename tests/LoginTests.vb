''' <summary>
''' Job 2: the login compares the encrypted pair with lines 5 and 6 of Server.ini.
''' </summary>
Public Class LoginTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a fresh server and a Server.ini holding the encrypted login pair.
    ''' </summary>
    Public Sub New()
        TestServer.Start()
    End Sub

    <Fact>
    Public Sub TheRightPairOpensTheMainWindow()
        ' The main window's caption is Upgrade Database, which shows that the right pair got past
        ' the login.
        Assert.Equal("Upgrade Database", LogIn().Text)
    End Sub

    <Fact>
    Public Sub ABlankOrWrongPairIsRefused()
        StartProgram()
        Dim frmLogin As Form = WaitForForm("LoginForm")
        Dim fnTry = Function(strName As String, strPassword As String) As List(Of String)
                        OnUi(Sub()
                                 Control(Of TextBox)(frmLogin, "txtLoginName").Text = strName
                                 Control(Of TextBox)(frmLogin, "txtUserPassword").Text = strPassword
                             End Sub)
                        Return Click(frmLogin, "cmdLogin")
                    End Function

        ' A name of a single space is refused as blank.
        Assert.Equal({"PLEASE ENTER LOGIN NAME."}, fnTry(" ", TestServer.LoginPassword))
        Assert.Equal({"PLEASE ENTER LOGIN PASSWORD."}, fnTry(TestServer.LoginName, ""))
        Assert.Equal({"Invalid Login Name or Password !..."}, fnTry(TestServer.LoginName, "wrong"))
        ' The right name in upper case is refused, so the name comparison is case-sensitive.
        Assert.Equal({"Invalid Login Name or Password !..."}, fnTry(TestServer.LoginName.ToUpper(), TestServer.LoginPassword))
        ' After every refusal the login form stays open.
        Assert.True(OnUi(Function() frmLogin.Visible))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeForms()
    End Sub
End Class
