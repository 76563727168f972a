''' <summary>
''' The main window's Exit: it asks first, and ends the program on Yes.
''' </summary>
Public Class MainWindowTests
    Implements IDisposable

    Public Sub New()
        TestServer.Start()
    End Sub

    <Fact>
    Public Sub ExitAsksAndNoKeepsTheProgram()
        Dim frmMain As Form = LogIn()
        Assert.Equal({"ARE YOU SURE YOU WANT TO EXIT APPLICATION"}, ClickMenu(frmMain, "mnuExit", "No"))
        Assert.True(OnUi(Function() frmMain.Visible))
    End Sub

    ''' <summary>
    ''' The windows the menu opens are children of the main window, drawn in its client area.
    ''' </summary>
    <Fact>
    Public Sub TheUpgradeWindowOpensInsideTheMainWindow()
        Dim frmMain As Form = LogIn()
        ClickMenu(frmMain, "MenuUpgradeDB")
        Dim frmUpgrade As Form = WaitForForm("DataUpgrade")
        Dim szArea As Drawing.Size = OnUi(Function() frmMain.Controls.OfType(Of MdiClient)().Single().ClientSize)
        Assert.True(szArea.Width >= 300 AndAlso szArea.Height >= 200, "The main window's client area is " & szArea.ToString())
        Assert.Same(frmMain, OnUi(Function() frmUpgrade.MdiParent))
    End Sub

    ''' <summary>
    ''' Yes ends the process, so this test runs the program in a process of its own (ExitDriver).
    ''' </summary>
    <Fact>
    Public Sub ExitWithYesEndsTheProgram()
        Dim psiDriver As New ProcessStartInfo("mono", """" & Path.Combine(AppFolder, "DatabaseManagementApp.Tests.exe") & """")
        psiDriver.UseShellExecute = False
        psiDriver.WorkingDirectory = AppFolder
        Using prcDriver As Process = Process.Start(psiDriver)
            Assert.True(prcDriver.WaitForExit(120000))
            Assert.Equal(0, prcDriver.ExitCode)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeForms()
    End Sub
End Class

''' <summary>
''' Run as a program by ExitWithYesEndsTheProgram: logs in with the Server.ini in place and
''' answers Yes to Exit. The program's End ends the process with code 0; if it goes on, Main
''' returns 1.
''' </summary>
Public Module ExitDriver
    Public Function Main() As Integer
        ClickMenu(LogIn(), "mnuExit", "Yes")
        Return 1
    End Function
End Module
