' Fills combo boxes with clsMyList items, each pairing display text with a value. The two device
' functions query DeviceMaster over ODBC through strConnectionString, which must already be set,
' and add one item per row. The other two functions add fixed pairs. Every function clears the
' list first and returns an empty string.
Option Explicit On

Imports System.Data.Odbc

Module modPopulateComboBox
    ''' <summary>
    ''' Items carry DeviceMasterId and are sorted by DeviceName. An intStatus below zero, such as
    ''' the default -1, omits the Where clause, so all devices are listed. A value of 1 adds "Where
    ''' Status = 1".
    ''' </summary>
    Public Function PopulateDeviceComboBox(ByVal cmbObj As ComboBox, Optional ByVal intStatus As Integer = -1)
        Dim clsCon As New clsConnection
        Dim ConDB As OdbcConnection = New OdbcConnection(strConnectionString)
        Dim strQuery As String
        Dim cmdDB As OdbcCommand
        Dim rdrDB As OdbcDataReader

        strQuery = "Select * from DeviceMaster "
        If intStatus >= 0 Then strQuery = strQuery & " Where Status = " & intStatus
        strQuery = strQuery & " Order By DeviceName"

        cmdDB = New OdbcCommand(strQuery, ConDB)

        ConDB.Open()
        rdrDB = cmdDB.ExecuteReader()

        cmbObj.Items.Clear()
        Dim intCnt As Integer = 0
        While rdrDB.Read()
            ' A NULL id becomes an empty string, which CInt cannot convert, so the call throws.
            cmbObj.Items.Add(New clsMyList(rdrDB.Item("DeviceName").ToString, CInt(rdrDB.Item("DeviceMasterId").ToString)))
            intCnt += 1
        End While

        rdrDB.Close()
        cmdDB.Dispose()
        ConDB.Close()

        Return ""
    End Function
    ''' <summary>
    ''' Matches PopulateDeviceComboBox except that each item's value is DeviceId and rows are sorted
    ''' by DeviceId, so the two lists can differ in order and in the value each item holds.
    ''' </summary>
    Public Function PopulateDeviceComboBoxWithDeviceId(ByVal cmbObj As ComboBox, Optional ByVal intStatus As Integer = -1)
        Dim clsCon As New clsConnection
        Dim ConDB As OdbcConnection = New OdbcConnection(strConnectionString)
        Dim strQuery As String
        Dim cmdDB As OdbcCommand
        Dim rdrDB As OdbcDataReader

        strQuery = "Select * from DeviceMaster "
        If intStatus >= 0 Then strQuery = strQuery & " Where Status = " & intStatus
        strQuery = strQuery & " Order By DeviceId"

        cmdDB = New OdbcCommand(strQuery, ConDB)

        ConDB.Open()
        rdrDB = cmdDB.ExecuteReader()

        cmbObj.Items.Clear()
        Dim intCnt As Integer = 0
        While rdrDB.Read()
            cmbObj.Items.Add(New clsMyList(rdrDB.Item("DeviceName").ToString, CInt(rdrDB.Item("DeviceId").ToString)))
            intCnt += 1
        End While

        rdrDB.Close()
        cmdDB.Dispose()
        ConDB.Close()

        Return ""
    End Function
    ''' <summary>
    ''' Start maps to "0" and Stop to "1". The values are passed as strings, while the device lists
    ''' pass integers.
    ''' </summary>
    Public Function PopulateDeviceComboBoxStatus(ByVal cmbObj As ComboBox, Optional ByVal intStatus As Integer = -1)
        cmbObj.Items.Clear()
        cmbObj.Items.Add(New clsMyList("Start", "0"))
        cmbObj.Items.Add(New clsMyList("Stop", "1"))
        Return ""
    End Function
    ''' <summary>
    ''' Saturate maps to "0" and Scroll to "1". The list is rebuilt on each call, so repeated calls
    ''' do not duplicate entries.
    ''' </summary>
    Public Function PopulateDeviceComboBoxMode(ByVal cmbObj As ComboBox, Optional ByVal intStatus As Integer = -1)
        cmbObj.Items.Clear()
        cmbObj.Items.Add(New clsMyList("Saturate", "0"))
        cmbObj.Items.Add(New clsMyList("Scroll", "1"))
        Return ""
    End Function
End Module
