Public Class frmLogin

    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        lblMessage.Text = ""

        'remove single quotes, semicolons, spaces and percent signs from what's typed in for user id
        txtStaffID.Text = Replace(txtStaffID.Text, "'", "")
        ' The cleaned ID is written back to the box, so both queries and LoggedInStaffID use the
        ' same value.
        txtStaffID.Text = Replace(txtStaffID.Text, ";", "")
        txtStaffID.Text = Replace(txtStaffID.Text, " ", "")
        txtStaffID.Text = Replace(txtStaffID.Text, "%", "")

        'confirm user id is valid before going through rest of validation process
        Dim TotalCount As Integer = 0
        TotalCount = GetStaffCount("Select Count(*) From Staff Where STAFStaffID = @StaffID",
                                   CreateVarCharParameter("@StaffID", txtStaffID.Text, 25))
        If TotalCount = 0 Then
            lblMessage.Text = "Unrecognized ID"
            txtStaffID.Focus()
            Exit Sub
        End If

        'remove single quotes from password
        txtPassword.Text = Replace(txtPassword.Text, "'", "")

        Dim sb As New System.Text.StringBuilder
        ' The key must be opened in the same batch as the SELECT, because each query gets its own
        ' connection. If the key is not open, DECRYPTBYKEY returns NULL and no row matches.
        sb.Append("OPEN SYMMETRIC KEY PDExpressEncryptionKey DECRYPTION ")
        sb.Append("BY CERTIFICATE PDExpressEncryptionCertificate ")
        sb.Append("Select Count(*) From Staff Where STAFStaffID = @StaffID AND ")
        ' VARCHAR(30) matches the 30-character @Password parameter, so both sides compare at the
        ' same width.
        sb.Append("CONVERT(VARCHAR(30),DECRYPTBYKEY(STAFPIN_Encrypted)) = @Password")

        'confirm password is valid before going through rest of validation process
        Dim PasswordCount As Integer = 0
        PasswordCount = GetStaffCount(sb.ToString,
                                      CreateVarCharParameter("@StaffID", txtStaffID.Text, 25),
                                      CreateVarCharParameter("@Password", txtPassword.Text, 30))
        If PasswordCount = 0 Then
            lblMessage.Text = "Unrecognized Password"
            txtPassword.Focus()
            Exit Sub
        End If

        'set variable to id for user who logged in
        LoggedInStaffID = txtStaffID.Text

        'display main form
        Dim frmNew As Form = My.Forms.frmMain
        frmNew.Show()

        'hide login form
        Hide()
    End Sub

    Private Shared Function CreateVarCharParameter(name As String, value As String, size As Integer) As System.Data.SqlClient.SqlParameter
        Dim parameter As New System.Data.SqlClient.SqlParameter(name, System.Data.SqlDbType.VarChar, size)
        parameter.Value = value
        Return parameter
    End Function

    Private Shared Function GetStaffCount(sql As String, ParamArray parameters() As System.Data.SqlClient.SqlParameter) As Integer
        ' A new connection is opened per call, so nothing from an earlier query carries over.
        Using cn As New System.Data.SqlClient.SqlConnection(cnString)
            Using cmd As New System.Data.SqlClient.SqlCommand(sql, cn)
                cmd.Parameters.AddRange(parameters)
                cn.Open()
                Dim result As Object = cmd.ExecuteScalar()
                ' No result counts as zero, which means not found.
                If result Is Nothing OrElse IsDBNull(result) Then Return 0
                Return Convert.ToInt32(result)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' ControlBox is False, so this is the only way to close the window.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        'quit application
        Application.Exit()
    End Sub


End Class
