' Stand-in for the Microsoft Excel interop assembly. Excel is a host program that is not to be had
' here, so this keeps only the members that CreateExcelFile in DataLogAnalysis, AlarmLogAnalysis
' and AuditTrailAnalysis call. The cells they write go into an NPOI workbook, and SaveAs writes it
' out as a real .xls file.

Public Enum XlFileFormat
    xlWorkbookNormal = -4143
End Enum

Public Enum XlSaveAsAccessMode
    xlNoChange = 1
End Enum

''' <summary>
''' The Excel application: one active workbook at a time, and the window that freezes its panes.
''' </summary>
Public Class ApplicationClass
    Private ReadOnly wbsBooks As Workbooks
    Private ReadOnly winWindow As Window
    Friend ActiveWorkbook As Workbook

    Public Sub New()
        wbsBooks = New Workbooks(Me)
        winWindow = New Window(Me)
    End Sub

    Public ReadOnly Property Workbooks() As Workbooks
        Get
            Return wbsBooks
        End Get
    End Property

    Public ReadOnly Property ActiveWindow() As Window
        Get
            Return winWindow
        End Get
    End Property

    ''' <summary>
    ''' The cells of the active workbook's sheet.
    ''' </summary>
    Public ReadOnly Property Cells() As Range
        Get
            Return ActiveWorkbook.Sheet.Cells
        End Get
    End Property

    Public Sub Quit()
        ActiveWorkbook = Nothing
    End Sub
End Class

Public Class Workbooks
    Private ReadOnly appOwner As ApplicationClass

    Friend Sub New(ByVal app As ApplicationClass)
        appOwner = app
    End Sub

    ''' <summary>
    ''' A new workbook with one sheet, which becomes the active one.
    ''' </summary>
    Public Function Add(Optional ByVal Template As Object = Nothing) As Workbook
        appOwner.ActiveWorkbook = New Workbook(appOwner)
        Return appOwner.ActiveWorkbook
    End Function
End Class

Public Class Workbook
    Friend ReadOnly Book As New HSSFWorkbook
    Friend ReadOnly Sheet As Worksheet

    Friend Sub New(ByVal app As ApplicationClass)
        Sheet = New Worksheet(app, Me, Book.CreateSheet("Sheet1"))
    End Sub

    Public ReadOnly Property ActiveSheet() As Object
        Get
            Return Sheet
        End Get
    End Property

    ''' <summary>
    ''' Writes the workbook to Filename in the Excel 97-2003 format, whatever FileFormat says.
    ''' </summary>
    Public Sub SaveAs(ByVal Filename As Object, Optional ByVal FileFormat As Object = Nothing, Optional ByVal Password As Object = Nothing, Optional ByVal WriteResPassword As Object = Nothing, Optional ByVal ReadOnlyRecommended As Object = Nothing, Optional ByVal CreateBackup As Object = Nothing, Optional ByVal AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange, Optional ByVal ConflictResolution As Object = Nothing, Optional ByVal AddToMru As Object = Nothing, Optional ByVal TextCodepage As Object = Nothing, Optional ByVal TextVisualLayout As Object = Nothing, Optional ByVal Local As Object = Nothing)
        Sheet.FitColumns()
        Using fsFile As New IO.FileStream(CStr(Filename), IO.FileMode.Create)
            Book.Write(fsFile)
        End Using
    End Sub

    Public Sub Close(Optional ByVal SaveChanges As Object = Nothing, Optional ByVal Filename As Object = Nothing, Optional ByVal RouteWorkbook As Object = Nothing)
    End Sub
End Class

Public Class Worksheet
    Private ReadOnly appOwner As ApplicationClass
    Private ReadOnly wbBook As Workbook
    Friend ReadOnly Sheet As ISheet
    Private ReadOnly lstFitColumns As New List(Of Integer)
    Private ReadOnly dicStyles As New Dictionary(Of String, ICellStyle)

    Friend Sub New(ByVal app As ApplicationClass, ByVal book As Workbook, ByVal shtSheet As ISheet)
        appOwner = app
        wbBook = book
        Sheet = shtSheet
    End Sub

    Public ReadOnly Property Application() As ApplicationClass
        Get
            Return appOwner
        End Get
    End Property

    Public Property Name() As String
        Get
            Return Sheet.SheetName
        End Get
        Set(ByVal value As String)
            wbBook.Book.SetSheetName(wbBook.Book.GetSheetIndex(Sheet), value)
        End Set
    End Property

    ''' <summary>
    ''' All cells: Cells(row, column) is one cell, both counted from 1.
    ''' </summary>
    Public ReadOnly Property Cells() As Range
        Get
            Return New Range(Me, 0, 0, False)
        End Get
    End Property

    ''' <summary>
    ''' All columns: Columns(column) is one whole column, counted from 1.
    ''' </summary>
    Public ReadOnly Property Columns() As Range
        Get
            Return New Range(Me, 0, 0, True)
        End Get
    End Property

    ''' <summary>
    ''' One cell named in A1 style.
    ''' </summary>
    Public ReadOnly Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
        Get
            Dim strCell As String = CStr(Cell1).ToUpper()
            Dim intColumn As Integer = 0
            Dim intPos As Integer = 0
            Do While intPos < strCell.Length AndAlso Char.IsLetter(strCell(intPos))
                intColumn = intColumn * 26 + (AscW(strCell(intPos)) - AscW("A"c) + 1)
                intPos += 1
            Loop
            Return New Range(Me, CInt(strCell.Substring(intPos)), intColumn, False)
        End Get
    End Property

    Public Sub Activate()
        wbBook.Book.SetActiveSheet(wbBook.Book.GetSheetIndex(Sheet))
    End Sub

    Public Sub [Select](Optional ByVal Replace As Object = Nothing)
        Sheet.IsSelected = True
    End Sub

    Friend Sub FitColumn(ByVal intColumn As Integer)
        If Not lstFitColumns.Contains(intColumn) Then lstFitColumns.Add(intColumn)
    End Sub

    ''' <summary>
    ''' Column widths are fitted once, when the file is saved, to the text the columns then hold.
    ''' </summary>
    Friend Sub FitColumns()
        For Each intColumn As Integer In lstFitColumns
            Try
                Sheet.AutoSizeColumn(intColumn - 1)
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Gives the cell the style of its current one with one setting changed. Equal styles are
    ''' shared, as the .xls format allows only a few thousand.
    ''' </summary>
    Friend Sub ChangeStyle(ByVal celCell As ICell, ByVal strSetting As String, ByVal objValue As Object)
        Dim dicSettings As New SortedDictionary(Of String, String)
        Dim strOld As String = ""
        For Each kvp In dicStyles
            If kvp.Value.Index = celCell.CellStyle.Index Then strOld = kvp.Key
        Next
        For Each strPart As String In strOld.Split(ChrW(1))
            If strPart <> "" Then dicSettings(strPart.Split(ChrW(2))(0)) = strPart.Split(ChrW(2))(1)
        Next
        dicSettings(strSetting) = CStr(objValue)
        Dim strKey As String = ""
        For Each kvp In dicSettings
            strKey &= kvp.Key & ChrW(2) & kvp.Value & ChrW(1)
        Next
        If Not dicStyles.ContainsKey(strKey) Then
            Dim stlStyle As ICellStyle = wbBook.Book.CreateCellStyle()
            Dim fntFont As IFont = wbBook.Book.CreateFont()
            For Each kvp In dicSettings
                Select Case kvp.Key
                    Case "Bold" : fntFont.IsBold = CBool(kvp.Value)
                    Case "Underline" : fntFont.Underline = If(CBool(kvp.Value), FontUnderlineType.Single, FontUnderlineType.None)
                    Case "Locked" : stlStyle.IsLocked = CBool(kvp.Value)
                    Case "NumberFormat" : stlStyle.DataFormat = wbBook.Book.CreateDataFormat().GetFormat(kvp.Value)
                    Case "Color"
                        Dim clrColor As Drawing.Color = Drawing.ColorTranslator.FromOle(CInt(kvp.Value))
                        stlStyle.FillForegroundColor = wbBook.Book.GetCustomPalette().FindSimilarColor(clrColor.R, clrColor.G, clrColor.B).Indexed
                        stlStyle.FillPattern = FillPattern.SolidForeground
                End Select
            Next
            stlStyle.SetFont(fntFont)
            dicStyles(strKey) = stlStyle
        End If
        celCell.CellStyle = dicStyles(strKey)
    End Sub
End Class

''' <summary>
''' One cell, one whole row or column (the other index 0), or the sheet's Cells or Columns.
''' </summary>
Public Class Range
    Private ReadOnly wsSheet As Worksheet
    Private ReadOnly intRow As Integer
    Private ReadOnly intColumn As Integer
    Private ReadOnly blnColumns As Boolean

    Friend Sub New(ByVal sheet As Worksheet, ByVal row As Integer, ByVal column As Integer, ByVal columns As Boolean)
        wsSheet = sheet
        intRow = row
        intColumn = column
        blnColumns = columns
    End Sub

    ''' <summary>
    ''' Cells(row, column) or Columns(column); setting it sets that cell's value.
    ''' </summary>
    Default Public Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Object
        Get
            If blnColumns Then Return New Range(wsSheet, 0, CInt(RowIndex), False)
            Return New Range(wsSheet, CInt(RowIndex), CInt(ColumnIndex), False)
        End Get
        Set(ByVal value As Object)
            CType(Item(RowIndex, ColumnIndex), Range).Value = value
        End Set
    End Property

    ''' <summary>
    ''' As in Excel, text that reads as a number is kept as a number.
    ''' </summary>
    Public Property Value() As Object
        Get
            Dim celCell As ICell = GetCell(False)
            If celCell Is Nothing Then Return Nothing
            Select Case celCell.CellType
                Case CellType.Numeric : Return celCell.NumericCellValue
                Case CellType.Boolean : Return celCell.BooleanCellValue
                Case CellType.String : Return celCell.StringCellValue
            End Select
            Return Nothing
        End Get
        Set(ByVal value As Object)
            Dim celCell As ICell = GetCell(True)
            Dim dblNumber As Double
            If value Is Nothing OrElse IsDBNull(value) Then
                celCell.SetCellType(CellType.Blank)
            ElseIf TypeOf value Is Boolean Then
                celCell.SetCellValue(CBool(value))
            ElseIf Double.TryParse(value.ToString(), Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, dblNumber) Then
                celCell.SetCellValue(dblNumber)
            Else
                celCell.SetCellValue(value.ToString())
            End If
        End Set
    End Property

    Public Property NumberFormat() As Object
        Get
            Return GetCell(True).CellStyle.GetDataFormatString()
        End Get
        Set(ByVal value As Object)
            ChangeStyle("NumberFormat", value)
        End Set
    End Property

    Public ReadOnly Property Interior() As Interior
        Get
            Return New Interior(Me)
        End Get
    End Property

    Public ReadOnly Property Font() As Font
        Get
            Return New Font(Me)
        End Get
    End Property

    Public ReadOnly Property EntireColumn() As Range
        Get
            Return New Range(wsSheet, 0, intColumn, False)
        End Get
    End Property

    Public ReadOnly Property EntireRow() As Range
        Get
            Return New Range(wsSheet, intRow, 0, False)
        End Get
    End Property

    Public Property Hidden() As Object
        Get
            Return wsSheet.Sheet.IsColumnHidden(intColumn - 1)
        End Get
        Set(ByVal value As Object)
            wsSheet.Sheet.SetColumnHidden(intColumn - 1, CBool(value))
        End Set
    End Property

    Public Property Locked() As Object
        Get
            Return GetCell(True).CellStyle.IsLocked
        End Get
        Set(ByVal value As Object)
            ChangeStyle("Locked", value)
        End Set
    End Property

    Public Sub AutoFit()
        wsSheet.FitColumn(intColumn)
    End Sub

    Private Function GetCell(ByVal blnCreate As Boolean) As ICell
        Dim rowRow As IRow = wsSheet.Sheet.GetRow(intRow - 1)
        If rowRow Is Nothing Then
            If Not blnCreate Then Return Nothing
            rowRow = wsSheet.Sheet.CreateRow(intRow - 1)
        End If
        Dim celCell As ICell = rowRow.GetCell(intColumn - 1)
        If celCell Is Nothing AndAlso blnCreate Then celCell = rowRow.CreateCell(intColumn - 1)
        Return celCell
    End Function

    ''' <summary>
    ''' A cell changes its own style; a whole row changes the style of each cell it holds.
    ''' </summary>
    Friend Sub ChangeStyle(ByVal strSetting As String, ByVal objValue As Object)
        If intColumn > 0 Then
            wsSheet.ChangeStyle(GetCell(True), strSetting, objValue)
        ElseIf wsSheet.Sheet.GetRow(intRow - 1) IsNot Nothing Then
            For Each celCell As ICell In wsSheet.Sheet.GetRow(intRow - 1).Cells
                wsSheet.ChangeStyle(celCell, strSetting, objValue)
            Next
        End If
    End Sub
End Class

Public Class Interior
    Private ReadOnly rngRange As Range

    Friend Sub New(ByVal range As Range)
        rngRange = range
    End Sub

    ''' <summary>
    ''' An OLE colour, as ColorTranslator.ToOle gives it; the file takes the nearest colour of its
    ''' palette.
    ''' </summary>
    Public WriteOnly Property Color() As Object
        Set(ByVal value As Object)
            rngRange.ChangeStyle("Color", value)
        End Set
    End Property
End Class

Public Class Font
    Private ReadOnly rngRange As Range

    Friend Sub New(ByVal range As Range)
        rngRange = range
    End Sub

    Public WriteOnly Property Bold() As Object
        Set(ByVal value As Object)
            rngRange.ChangeStyle("Bold", value)
        End Set
    End Property

    Public WriteOnly Property Underline() As Object
        Set(ByVal value As Object)
            rngRange.ChangeStyle("Underline", value)
        End Set
    End Property
End Class

''' <summary>
''' The application window: FreezePanes keeps the rows above SplitRow in view.
''' </summary>
Public Class Window
    Private ReadOnly appOwner As ApplicationClass
    Private intSplitRow As Integer

    Friend Sub New(ByVal app As ApplicationClass)
        appOwner = app
    End Sub

    Public Property SplitRow() As Integer
        Get
            Return intSplitRow
        End Get
        Set(ByVal value As Integer)
            intSplitRow = value
        End Set
    End Property

    Public WriteOnly Property FreezePanes() As Boolean
        Set(ByVal value As Boolean)
            If value Then appOwner.ActiveWorkbook.Sheet.Sheet.CreateFreezePane(0, intSplitRow)
        End Set
    End Property
End Class
