' Holds list entries that pair display text with a numeric or text key, and returns the text from
' ToString so a list control displaying these objects shows the name while code reads the key
' back. clsMyList keeps an integer key and a separate string key, each filled by a different
' constructor. clsMyListText keeps only a string key. clsWin32ClipboardAPI declares user32
' clipboard functions.
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Public Class clsMyList
    Private sName As String
    Private iID As Integer
    Private iIDS As String
    ''' <summary>
    ''' Sets only the name and integer key, so the string key read through Item stays Nothing.
    ''' </summary>
    Public Sub New()
        sName = ""
        iID = 0
    End Sub
    Public Sub New(ByVal Name As String, ByVal ID As Integer)
        sName = Name
        iID = ID
    End Sub
    ''' <summary>
    ''' ID goes into the string key and ID1 is not used, so ItemData reads 0, the Integer default.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal ID As String, ByVal ID1 As String)
        sName = Name
        iIDS = ID
    End Sub
    Public Property Name() As String
        Get
            Name = sName
        End Get
        Set(ByVal Value As String)
            sName = Value
        End Set
    End Property
    Public Property ItemData() As Integer
        Get
            ItemData = iID
        End Get
        Set(ByVal Value As Integer)
            iID = Value
        End Set
    End Property
    ''' <summary>
    ''' The Id argument is never consulted, so every key reads and writes the same single string,
    ''' and list("a") equals list("b").
    ''' </summary>
    Default Public Property Item(ByVal Id As String) As String
        Get
            Item = iIDS
        End Get
        Set(ByVal Value As String)
            iIDS = Value
        End Set
    End Property
    ''' <summary>
    ''' Returning the name is what a list control shows for this entry.
    ''' </summary>
    Public Overrides Function ToString() As String
        ToString = sName
    End Function
End Class
Public Class clsMyListText
    Private sName As String
    Private iID As String
    Public Sub New()
        sName = ""
        ' The default key is the text "0", mirroring the integer 0 in clsMyList.
        iID = "0"
    End Sub
    Public Sub New(ByVal Name As String, ByVal ID As String)
        sName = Name
        iID = ID
    End Sub
    Public Property Name() As String
        Get
            Name = sName
        End Get
        Set(ByVal Value As String)
            sName = Value
        End Set
    End Property
    Public Property ItemData() As String
        Get
            ItemData = iID
        End Get
        Set(ByVal Value As String)
            iID = Value
        End Set
    End Property
    Public Overrides Function ToString() As String
        ToString = sName
    End Function
End Class
Public Class clsWin32ClipboardAPI
    ' The clipboard format can be any of the predefined clipboard formats.
    ' Here, we only use a bitmap format.
    Public Const CF_BITMAP As UInteger = 2
    ''' <summary>
    ''' Being private, OpenClipboard can only be called from inside this class.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="OpenClipboard")> _
    Private Shared Function OpenClipboard( _
      ByVal hWndNewOwner As IntPtr) As Boolean
    End Function

    ' Return value: True if successful; False otherwise.
    ' Remarks:
    '   We cannot open the clipboard if it is already
    '   opened by another window.
    <DllImport("user32.dll", EntryPoint:="CloseClipboard")> _
    Public Shared Function CloseClipboard() As Boolean
    End Function

    ' Return value: True if the specified format is available;
    ' False otherwise.
    <DllImport("user32.dll", EntryPoint:="IsClipboardFormatAvailable", ExactSpelling:=True, CharSet:=CharSet.Auto)> _
    Private Shared Function IsClipboardFormatAvailable( _
      ByVal format As UInteger) As Boolean
    End Function

    Private Function GetClipboardData( _
      ByVal uFormat As UInteger) As IntPtr
    End Function

End Class
