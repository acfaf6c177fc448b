Public Class frmMain

    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Ending the application also closes the settings form that a start through Settings leaves hidden.
        Application.Exit()
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim myDA As SqlClient.SqlDataAdapter
        Dim tblKeys As DataTable = New DataTable("Keys")
        Dim dr As DataRow

        ' The IDs that can be changed are the primary key columns of the base tables that name an ID of their own
        ' after the four-letter prefix (STAFStaffID, VALHListID), not a table's bare ID, Key or Number.
        myDA = New SqlClient.SqlDataAdapter("Select C.TABLE_NAME, C.COLUMN_NAME From INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE As C " _
            & "Join INFORMATION_SCHEMA.TABLES As T On T.TABLE_NAME = C.TABLE_NAME " _
            & "Where C.CONSTRAINT_NAME Like 'PK_%' And C.COLUMN_NAME Like '____%_ID' And T.TABLE_TYPE = 'BASE TABLE' Order By C.TABLE_NAME, C.COLUMN_NAME", cnString)
        myDA.Fill(tblKeys)
        For Each dr In tblKeys.Rows
            cboIDField.Items.Add(dr("TABLE_NAME").ToString & "." & dr("COLUMN_NAME").ToString)
        Next
        If cboIDField.Items.Count > 0 Then cboIDField.SelectedIndex = 0
    End Sub

    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        If txtOldID.Text = "" Or txtNewID.Text = "" Then
            MsgBox("Please enter both the Old ID and the New ID.", MsgBoxStyle.OkOnly, "Mass Change ID")
            Exit Sub
        End If

        ' Every column named with a four-letter table prefix and the key name after its own prefix
        ' holds the ID: STAFStaffID gives StaffID, so SECRStaffID, STAFStaffID ... The programs also write
        ' a staff ID as a report's uploader and in every UpdatedBy column, and a list ID as a field's value list.
        Dim ColumnName As String = Mid(cboIDField.Text, InStr(cboIDField.Text, ".") + 1)
        Dim Others() As String = {"", ""}
        If Mid(ColumnName, 5) = "StaffID" Then Others = {"____UploadedBy", "%UpdatedBy%"}
        If Mid(ColumnName, 5) = "ListID" Then Others = {"____ValueList", ""}
        Dim myDA As SqlClient.SqlDataAdapter
        myDA = New SqlClient.SqlDataAdapter("Select C.TABLE_NAME, C.COLUMN_NAME From INFORMATION_SCHEMA.COLUMNS As C " _
            & "Join INFORMATION_SCHEMA.TABLES As T On T.TABLE_NAME = C.TABLE_NAME " _
            & "Where T.TABLE_TYPE = 'BASE TABLE' And (C.COLUMN_NAME Like @Pattern Or C.COLUMN_NAME Like @Other1 Or C.COLUMN_NAME Like @Other2) Order By C.TABLE_NAME, C.COLUMN_NAME", cnString)
        myDA.SelectCommand.Parameters.AddWithValue("@Pattern", "____" & Mid(ColumnName, 5))
        myDA.SelectCommand.Parameters.AddWithValue("@Other1", Others(0))
        myDA.SelectCommand.Parameters.AddWithValue("@Other2", Others(1))
        tblDictionary = New DataTable("Dictionary")
        myDA.Fill(tblDictionary)

        Dim dr As DataRow
        Dim Fields As String = ""
        For Each dr In tblDictionary.Rows
            Fields = Fields & vbNewLine & dr("TABLE_NAME").ToString & "." & dr("COLUMN_NAME").ToString
        Next
        If MsgBox("Change ID " & txtOldID.Text & " to " & txtNewID.Text & " in these fields?" & vbNewLine & Fields, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Mass Change ID") <> MsgBoxResult.Yes Then Exit Sub

        ' All the updates run in one transaction: a failing statement undoes them all. The foreign keys of the
        ' tables changed are off during the updates and checked again before the commit.
        Dim cn As SqlClient.SqlConnection = New SqlClient.SqlConnection(cnString)
        Dim tr As SqlClient.SqlTransaction
        Dim cmd As SqlClient.SqlCommand
        Dim Field As String = ""
        Dim Count As Integer
        Dim Total As Integer = 0
        lstResults.Items.Clear()
        cn.Open()
        tr = cn.BeginTransaction()
        Dim Tables() As String = tblDictionary.Rows.Cast(Of DataRow)().Select(Function(r) r("TABLE_NAME").ToString).Distinct().ToArray()
        Try
            For Each Table As String In Tables
                cmd = New SqlClient.SqlCommand("ALTER TABLE [" & Table & "] NOCHECK CONSTRAINT ALL", cn, tr)
                cmd.ExecuteNonQuery()
            Next
            For Each dr In tblDictionary.Rows
                Field = dr("TABLE_NAME").ToString & "." & dr("COLUMN_NAME").ToString
                cmd = New SqlClient.SqlCommand("Update [" & dr("TABLE_NAME").ToString & "] Set [" & dr("COLUMN_NAME").ToString & "] = @NewID Where [" & dr("COLUMN_NAME").ToString & "] = @OldID", cn, tr)
                cmd.Parameters.AddWithValue("@NewID", txtNewID.Text)
                cmd.Parameters.AddWithValue("@OldID", txtOldID.Text)
                Count = cmd.ExecuteNonQuery()
                lstResults.Items.Add(Field & ": " & Count & " rows changed")
                Total = Total + Count
            Next
            For Each Table As String In Tables
                Field = Table
                cmd = New SqlClient.SqlCommand("ALTER TABLE [" & Table & "] WITH CHECK CHECK CONSTRAINT ALL", cn, tr)
                cmd.ExecuteNonQuery()
            Next
            tr.Commit()
            lstResults.Items.Add("Total: " & Total & " rows changed")
            MsgBox(Total & " rows changed.", MsgBoxStyle.OkOnly, "Mass Change ID")
        Catch ex As SqlClient.SqlException
            tr.Rollback()
            lstResults.Items.Clear()
            MsgBox("Unable to change " & Field & ":" & vbNewLine & ex.Errors(0).Message & vbNewLine & "No IDs were changed.", MsgBoxStyle.OkOnly, "Mass Change ID")
        End Try
        cn.Close()
    End Sub

End Class
