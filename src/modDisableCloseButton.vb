''' <summary>
''' Declares the user32 calls that get a window's system menu and remove items from it, along with
''' the standard system-menu command IDs that RemoveMenu accepts.
''' </summary>
Module modDisableCloseButton
    Declare Function apiRemoveMenu Lib "user32" Alias "RemoveMenu" (ByVal hMenu As Integer, ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer
    Declare Function apiGetSystemMenu Lib "user32" Alias "GetSystemMenu" (ByVal hwnd As Integer, ByVal bRevert As Integer) As Integer
    Public Const SC_SIZE = &HF000
    Public Const SC_MOVE = &HF010
    Public Const SC_MINIMIZE = &HF020
    Public Const SC_MAXIMIZE = &HF030
    Public Const SC_CLOSE = &HF060
    Public Const SC_RESTORE = &HF120
    ''' <summary>
    ''' With this flag, nPosition is read as a command ID such as SC_CLOSE, not as a menu position.
    ''' </summary>
    Public Const MF_BYCOMMAND = &H0
    Public Const MF_SEPARATOR = &H800
End Module
