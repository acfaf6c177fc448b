Imports System.Data.SqlClient
Imports System.IO
Imports System.Text

Public Class frmPreview

  Private Sub frmPreview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    'Purpose:  Show the designed report frmMain.ReportNumber names, filled by its embedded query

    Dim tblReport As New DataTable
    ' The report number goes in as a parameter, so it needs no quoting.
    Using da As New SqlDataAdapter("Select RPTHName, RPTHReportLayout From RPTH Where RPTHNumber = @ReportNumber", cnString)
      da.SelectCommand.Parameters.AddWithValue("@ReportNumber", frmMain.ReportNumber)
      da.Fill(tblReport)
    End Using
    ' With no stored report the form stays empty and keeps its designer title.
    If tblReport.Rows.Count = 0 Then Exit Sub

    Me.Text = tblReport.Rows(0)("RPTHName").ToString
    Dim strLayout As String = tblReport.Rows(0)("RPTHReportLayout").ToString
    Dim strQuery As String = ""

    ' The query is stored before the layout, split at the first "|///".
    If Microsoft.VisualBasic.Left(strLayout, 3) <> "///" Then
      ' For "Select * From X|///..." InStr gives 16, so the query is the first 15 characters and
      ' the layout starts at the "///". Text with no "|///" gives 0, and Left then throws.
      Dim lngQueryLocation As Integer = InStr(strLayout, "|///")
      strQuery = Microsoft.VisualBasic.Left(strLayout, lngQueryLocation - 1)
      strLayout = Mid(strLayout, lngQueryLocation + 1)
    End If

    Dim rpt As DevExpress.XtraReports.UI.XtraReport
    Using ms As New MemoryStream(Encoding.UTF8.GetBytes(strLayout))
      rpt = DevExpress.XtraReports.UI.XtraReport.FromStream(ms, True)
    End Using

    Dim ds As New DataSet("PDExpress")
    ' Without a query the DataSet has no "Query" table, so the report binds to nothing.
    If strQuery <> "" Then
      Using da As New SqlDataAdapter(strQuery, cnString)
        da.Fill(ds, "Query")
      End Using
    End If
    rpt.DataSource = ds
    rpt.DataMember = "Query"

    PrintControl1.PrintingSystem = rpt.PrintingSystem
    rpt.CreateDocument()

  End Sub

End Class
