''' <summary>
''' Lets the user replace the query embedded in a report's stored layout. On Save, IsValidQuery
''' first checks the text by requiring the word SELECT and running it against the database. Only if
''' it passes is the layout for ReportID read from RPTH, given to frmMain.EmbedQueryInLayout, and
''' written back with a parameterized update. The caller must set ReportID before Save is clicked.
''' The Save button is enabled only while the text box is non-empty.
''' </summary>
Public Class frmEditQuery
    Public ReportID As String

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()

    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' IsValidQuery returns a two-element array: element 0 is "OK" or "INVALID", and element 1
        ' holds the reason when it is invalid.
        Dim isValid() As String = IsValidQuery(txtEditQuery.Text)
        If isValid(0) = "INVALID" Then
            MsgBox("The query entered is invalid." & vbNewLine & vbNewLine & isValid(1), MsgBoxStyle.Information, "Unable to Update Embedded Report Query.")
            Exit Sub
        End If
        ' Single quotes in ReportID are doubled so it can sit inside the quoted literal of this
        ' lookup.
        Dim Template As String = Common.GetValue("Select RPTHReportLayout From RPTH Where RPTHNumber = '" & Replace(ReportID, "'", "''") & "'", cnString)

        Template = frmMain.EmbedQueryInLayout(Template, txtEditQuery.Text)
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        cn.ConnectionString = cnString
        cn.Open()
        cmd = New SqlClient.SqlCommand
        cmd.CommandType = CommandType.Text
        cmd.Connection = cn
        cmd.CommandText = "Update RPTH Set RPTHReportLayout = @RPTHReportLayout " & _
                        "Where RPTHNumber = @RPTHNumber"
        Dim parReportLayout As New SqlClient.SqlParameter
        parReportLayout.ParameterName = "@RPTHReportLayout"
        parReportLayout.SqlDbType = SqlDbType.Text
        parReportLayout.Value = Template
        cmd.Parameters.Add(parReportLayout)
        Dim parReportID As New SqlClient.SqlParameter
        parReportID.ParameterName = "@RPTHNumber"
        ' A Nothing ReportID is sent as an empty string, since a parameter whose Value is Nothing
        ' is treated as not supplied.
        parReportID.Value = If(ReportID, String.Empty)
        cmd.Parameters.Add(parReportID)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            MsgBox(ex.Message, MsgBoxStyle.Information, "Unable to Update Embedded Report Query.")
            ' On a server error the form stays open with the edited text, after Finally has closed
            ' the connection.
            Exit Sub
        Finally
            cmd = Nothing
            cn.Close()
        End Try
        Me.Close()
    End Sub

    Private Function IsValidQuery(QueryText As String) As String()
        Dim msg(1) As String
        msg(0) = "OK"
        If Len(QueryText) > 0 Then
            ' The test ignores case and matches SELECT anywhere in the text, not only at its
            ' start.
            If InStr(UCase(QueryText), "SELECT") > 0 Then
                Try
                    Dim da As SqlClient.SqlDataAdapter
                    Dim ds As DataSet = New DataSet
                    ds.DataSetName = "PDExpress"
                    ' The text runs in a transaction that is never committed, so its changes are
                    ' undone when the transaction is disposed.
                    Using cn As New SqlClient.SqlConnection(cnString)
                        cn.Open()
                        Using Validation As SqlClient.SqlTransaction = cn.BeginTransaction()
                            da = New SqlClient.SqlDataAdapter(QueryText, cn)
                            da.SelectCommand.Transaction = Validation
                            ' Filling runs the text and loads its results into the DataSet. Only a
                            ' SqlException marks the query invalid; any other exception passes to
                            ' the caller.
                            da.Fill(ds, "Query")
                        End Using
                    End Using
                Catch ex As SqlClient.SqlException
                    msg(0) = "INVALID"
                    msg(1) = "The server responded (" & ex.Message & ") when attempting to run the Query."
                End Try
            Else
                msg(0) = "INVALID"
                msg(1) = "The query does not appear to be a SQL Select Query."
            End If

        Else
            msg(0) = "INVALID"
            msg(1) = "The query does not appear to be a SQL Select Query."

        End If
        Return msg

    End Function

    Private Sub txtEditQuery_TextChanged(sender As Object, e As EventArgs) Handles txtEditQuery.TextChanged
        ' Save stays disabled for empty text, which IsValidQuery would reject anyway.
        If Len(txtEditQuery.Text) > 0 Then
            btnSave.Enabled = True
        Else
            btnSave.Enabled = False
        End If

    End Sub

End Class
