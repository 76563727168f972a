''' <summary>
''' Shows the table that OpenReport filled, under the report's title. The report engine the names
''' come from is not part of this program, so the rows are shown as they came.
''' </summary>
Public Class ReportViewer
    Public MyReportDataTable As DataTable
    Public MyReportName As String
    Public MyReportTitle As String
    Public MyReportParaName As String
    Public MyReportParaValue As String

    Private Sub ReportViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = MyReportName
        lblReportTitle.Text = MyReportTitle
        grdReport.DataSource = MyReportDataTable
    End Sub
End Class
