' Holds the session state shared across the application, UI label strings, a generated key string
' and the database connection strings. ConnectDatbase fills the connection strings and the
' application login from Server.ini, so it must run before any code reads them. It also relies on
' strArchiveDBName and strRestoreDBName already holding database names. GenKey builds
' strEnCryptionKey once, when the module's fields are initialized.
Option Explicit On

Imports System
Imports System.Data.Odbc
Imports System.Windows.Forms
Imports System.Security.AccessControl
Imports System.Management
Imports System.ServiceProcess
Imports System.ServiceProcess.ServiceController
Imports System.Security.Cryptography
Imports CrystalDecisions.Shared

Module modMain
    Public strUserName As String
    Public lngUserId As Long
    Public lngCompanyId As Long
    Public blnUserAddRight() As Boolean, blnUserEditRight() As Boolean, blnUserDeleteRight() As Boolean, strUserMenuName() As String
    Public strAL As String, strAR As String
    Public strAC As String
    Public strFirst As String, strPrev As String, strNext As String, strLast As String
    Public strFormName As String
    Public strValue As String
    Public strFromDate As Date
    Public strToDate As Date

    Public strAdd As String = "Add"
    Public strEdit As String = "Edit"
    Public strDelete As String = "Delete"
    Public strForm As String = "Form"
    Public strGrid As String = "Grid"

    Public strAsc As String = "Asc"
    Public strDesc As String = "Desc"

    Public intEncryptLength As Integer = 25
    ''' <summary>
    ''' Set at module initialization, giving a string of intEncryptLength (25) characters.
    ''' </summary>
    Public strEnCryptionKey As String = CStr(GenKey(intEncryptLength))
    Private key() As Byte = New Byte() {}
    Private IV() As Byte = New Byte() {&H26, &H37, &HCE, &H30, &H1C, &H40, &H14, &H10}
    Private stringKey As String = "PLACEHOLDER_KEY"
    ''' <summary>
    ''' Appends one character per pass for iKeyLength passes. A length below 1 skips the loop and
    ''' returns an empty string.
    ''' </summary>
    Function GenKey(ByVal iKeyLength) As Object
        Dim iCountr As Object
        Dim sKey As String
        Dim iIntChar As Object
        Dim i As Object
        Dim j As Object

        sKey = String.Empty
        i = Asc("#")
        j = Asc("`")

        For iCountr = 1 To iKeyLength
            ' Nothing in this expression depends on iCountr, so each pass appends the same
            ' character code: (96 - 35 + 1) * 3 + 35 = 221.
            sKey = sKey & Chr(CInt(Int(((j - i + 1) * 3) + i))) & ""
        Next

        Return sKey

    End Function

    Public strMasterConnectionString As String
    Public strDBConnectionString As String
    Public strArchiveConnectionString As String

    ''' <summary>
    ''' Reads Server.ini from the program folder in the order frmDSN writes it (server, database,
    ''' user, password, then the encrypted login name and password), sets the connection strings
    ''' and the application login from it, and returns True when the named database opens. A
    ''' missing or short file, or a server that refuses, returns False.
    ''' </summary>
    Public Function ConnectDatbase(ByVal objCaller As Object) As Boolean
        Dim strFileName As String = Application.StartupPath & "\Server.ini"
        If Not IO.File.Exists(strFileName) Then Return False
        Dim strLines() As String = IO.File.ReadAllLines(strFileName)
        ' The lines are read by position. A shorter file cannot supply the login pair, so it is
        ' rejected before any connection string or login value changes.
        If strLines.Length < 6 Then Return False

        ' One builder is reused for all four strings. Each InitialCatalog assignment changes only
        ' the database, and each ConnectionString read captures the builder as it stands, so the
        ' strings share server and credentials. Reordering these lines would pair a string with
        ' the wrong database.
        Dim csbServer As New Data.SqlClient.SqlConnectionStringBuilder
        csbServer.DataSource = strLines(0)
        csbServer.UserID = strLines(2)
        csbServer.Password = strLines(3)
        csbServer.InitialCatalog = strLines(1)
        strConnectionString = csbServer.ConnectionString
        csbServer.InitialCatalog = strArchiveDBName
        strArchiveConnectionString = csbServer.ConnectionString
        csbServer.InitialCatalog = strRestoreDBName
        strDBConnectionString = csbServer.ConnectionString
        csbServer.InitialCatalog = "master"
        strMasterConnectionString = csbServer.ConnectionString
        strApplicationUserName = strLines(4)
        strApplicationPassword = strLines(5)

        ' Only strConnectionString is opened, so True says nothing about the archive, restore or
        ' master databases. The Using block closes the test connection as soon as Open succeeds.
        Try
            Using DBConn As New Data.SqlClient.SqlConnection(strConnectionString)
                DBConn.Open()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
