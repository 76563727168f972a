''' <summary>
''' Holds the program's shared global state as public module fields that any form or module can read
''' and write directly: database and server connection settings, serial-port parameters, the
''' logged-in user's session details, grid filter state and report header text. Nothing here assigns
''' values at run time, so each caller must set the fields it depends on before other code reads
''' them.
''' </summary>
Module modDeclaration
    '---------------------------------------------------------------------------------
    ' Declare beech Global Variable
    '---------------------------------------------------------------------------------
    Public strConnectionString As String
    ''' <summary>
    ''' Has no As clause, so this field is typed Object rather than String.
    ''' </summary>
    Public strApplicationName = "Upgrade Database"
    ''' <summary>
    ''' The backup name and the main database name start out the same, while the archive and restore
    ''' databases add a suffix to that base name.
    ''' </summary>
    Public strDbBackupName As String = "ICDAS2_1"
    Public strDatabaseName As String = "ICDAS2_1"
    Public strArchiveDBName As String = "ICDAS2_1_Archive"
    Public strRestoreDBName As String = "ICDAS2_1_Restore"
    Public strDatabasePassword As String = "<database-password>"
    Public strDatabaseUserName As String = "sa"
    Public strServerName As String = "SERVER"
    Public strApplicationPassword As String = "<application-password>"
    Public strApplicationUserName As String = "admin"
    ''' <summary>
    ''' Serial-port settings stay at zero or Nothing until some other code assigns them.
    ''' </summary>
    Public intComPort As Integer
    Public intBaudRate As Integer
    Public intStopBit As Integer
    Public intDataBit As Integer
    Public strParity As String

    ''' <summary>
    ''' In VB.NET the trailing As String applies to every name in this list, so all seven session
    ''' fields are Strings.
    ''' </summary>
    Public gblUserId, gblUserAuthentication, gblUserGroupId, gblLoginName, gblUserName, gblBusinessUnitId, gblAccessibleBusinessUnitId As String
    Public gblErrorMsg As String
    Public strFilterText As String
    Public intFilterClick As Integer
    Public intFilterColumnIndex As Integer
    Public intFilterColumnCount As Integer
    Public strDefaultWhereClause As String
    Public strFilterFromDate, strFilterToDate As String
    Public strAddonLabel1, strAddonLabel2, strAddonLabel3 As String
    Public strCompanyName As String
    Public strCompanyCode As String
    Public strHeaderNote As String
    Public strFooterNote As String
    Public strReportDisplayDateTime As String
    Public strCompanyAlias As String
    Public intLogOutTime As Integer
    ''' <summary>
    ''' Each line declares both of its names as Double.
    ''' </summary>
    Public dblProductWaterDipensing, dblProductWaterDipensingTankNo As Double
    Public dblProcessWaterDipensing, dblProcessWaterDipensingTankNo As Double
    Public strAccessRights As String
    Public gblstrComments As String
    Public gblFlgLoginCheck As Boolean
    Public strFomrName As String
    Public strDeviceSrNo As String

    Public strUpdateTableQueryError As String

End Module
