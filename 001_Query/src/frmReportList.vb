' Lists the format 'A' reports that SECR links to the logged-in staff ID, lets the user delete
' one, and returns the chosen report number through frmMain.SelectedReportID before closing. Load
' and Delete run the same query, bind the grid to table "Query" in a new DataSet, and fix the
' three column widths. The third grid column, Number, is the value read by Open, double-click and
' Delete. SelectionChanged turns Open and Delete on when a row is selected and off otherwise, and
' a reload that returns no rows also turns them off.
Imports System.Text

Public Class frmReportList
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel returns the literal "CANCEL" in place of a report number.
        frmMain.SelectedReportID = "CANCEL"
        Me.Close()
    End Sub

    Private Sub frmReportList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dsTemp As DataSet
        Dim daTemp As SqlClient.SqlDataAdapter
        Dim strSQL As StringBuilder

        dsTemp = New DataSet
        dsTemp.DataSetName = "PDExpress"
        strSQL = New StringBuilder
        strSQL.Append("Select RPTHName as [Report Name], RPTHDateUploaded as [Last Updated], RPTHNumber as [Number] ")
        strSQL.Append("from RPTH Join SECR on RPTHNumber = SECRReportNumber ")
        ' Single quotes in the staff ID are doubled so the value stays inside the SQL string
        ' literal, and the join with SECR keeps only reports linked to that ID.
        strSQL.Append("Where RPTHFormat = 'A' AND SECRStaffID = '" & Replace(LoggedInStaffID, "'", "''") & "' ")
        strSQL.Append("Order By RPTHName, RPTHDateUploaded ")

        daTemp = New SqlClient.SqlDataAdapter(strSQL.ToString, cnString)
        daTemp.Fill(dsTemp, "Query")
        grdReports.DataSource = dsTemp
        grdReports.DataMember = "Query"

        ' With no rows there is nothing to select, so Open and Delete are switched off.
        If grdReports.Rows.Count = 0 Then
            btnDelete.Enabled = False
            btnOpen.Enabled = False
        End If

        ' Setting min, max and width to the same value fixes each column's width. The indexes
        ' follow the select list: 0 is name, 1 is date, 2 is number.
        grdReports.MasterTemplate.Columns(0).MinWidth = 400
        grdReports.MasterTemplate.Columns(0).MaxWidth = 400
        grdReports.MasterTemplate.Columns(0).Width = 400
        grdReports.MasterTemplate.Columns(1).MinWidth = 130
        grdReports.MasterTemplate.Columns(1).MaxWidth = 130
        grdReports.MasterTemplate.Columns(1).Width = 130
        grdReports.MasterTemplate.Columns(2).MinWidth = 80
        grdReports.MasterTemplate.Columns(2).MaxWidth = 80
        grdReports.MasterTemplate.Columns(2).Width = 80
        grdReports.MasterTemplate.Columns(2).TextAlignment = ContentAlignment.MiddleCenter

    End Sub

    Private Sub grdReports_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdReports.DoubleClick
        ' Double-click closes the form only when exactly one row is selected; otherwise the form
        ' stays open.
        If grdReports.SelectedRows.Count = 1 Then
            frmMain.SelectedReportID = grdReports.SelectedRows(0).Cells(2).Value
            Me.Close()
        End If
    End Sub

    Private Sub grdReports_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdReports.SelectionChanged
        If grdReports.SelectedRows.Count = 0 Then
            btnOpen.Enabled = False
            btnDelete.Enabled = False
        Else
            btnOpen.Enabled = True
            btnDelete.Enabled = True
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim result As Integer
        Dim strReportNumber As String
        Dim dsTemp As DataSet
        Dim daTemp As SqlClient.SqlDataAdapter
        Dim strSQL As StringBuilder

        If grdReports.Rows.Count = 0 Then
            Exit Sub
        End If

        ' OK continues with the delete, while Cancel leaves the database and grid unchanged.
        result = MsgBox("Are you sure you want to delete the selected report?", MsgBoxStyle.OkCancel, "Confirm Delete")
        If result = MsgBoxResult.Cancel Then
            Exit Sub
        End If

        ' The report number is read from the Number cell of the first selected row.
        strReportNumber = grdReports.SelectedRows(0).Cells(2).Value
        ' The RPTH report row and its SECR access rows are deleted by report number in two
        ' separate commands.
        ExecSQLCommand("Delete From RPTH Where RPTHNumber = '" & Replace(strReportNumber, "'", "''") & "'", cnString)
        ExecSQLCommand("Delete From SECR Where SECRReportNumber = '" & Replace(strReportNumber, "'", "''") & "'", cnString)

        ' The load query runs again and the grid is rebound to a new DataSet, so the deleted
        ' report drops out of the list.
        dsTemp = New DataSet
        dsTemp.DataSetName = "PDExpress"
        strSQL = New StringBuilder
        strSQL.Append("Select RPTHName as [Report Name], RPTHDateUploaded as [Last Updated], RPTHNumber as [Number] ")
        strSQL.Append("from RPTH Join SECR on RPTHNumber = SECRReportNumber ")
        strSQL.Append("Where RPTHFormat = 'A' AND SECRStaffID = '" & Replace(LoggedInStaffID, "'", "''") & "' ")
        strSQL.Append("Order By RPTHName, RPTHDateUploaded ")

        daTemp = New SqlClient.SqlDataAdapter(strSQL.ToString, cnString)
        daTemp.Fill(dsTemp, "Query")
        grdReports.DataSource = dsTemp
        grdReports.DataMember = "Query"

        If grdReports.Rows.Count = 0 Then
            btnDelete.Enabled = False
            btnOpen.Enabled = False
        End If

        grdReports.MasterTemplate.Columns(0).MinWidth = 410
        grdReports.MasterTemplate.Columns(0).MaxWidth = 410
        grdReports.MasterTemplate.Columns(0).Width = 410
        grdReports.MasterTemplate.Columns(1).MinWidth = 130
        grdReports.MasterTemplate.Columns(1).MaxWidth = 130
        grdReports.MasterTemplate.Columns(1).Width = 130
        grdReports.MasterTemplate.Columns(2).MinWidth = 80
        grdReports.MasterTemplate.Columns(2).MaxWidth = 80
        grdReports.MasterTemplate.Columns(2).Width = 80
        grdReports.MasterTemplate.Columns(2).TextAlignment = ContentAlignment.MiddleCenter

    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        ' Open reads the first selected row, and SelectionChanged enables this button only when a
        ' row is selected.
        frmMain.SelectedReportID = grdReports.SelectedRows(0).Cells(2).Value
        Me.Close()
    End Sub
End Class
