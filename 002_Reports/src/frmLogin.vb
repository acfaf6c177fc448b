''' <summary>
''' Signs a staff member in by checking the Staff table through GetStaffCount, first for the typed
''' ID alone and then for the ID together with the password. Checking the ID on its own first lets
''' the user be told which of the two was wrong. On success the ID is stored in
''' startup.LoggedInStaffID, and the form switches to the main form.
''' </summary>
Public Class frmLogin
    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        lblMessage.Text = ""

        ' Clean up ID
        txtStaffID.Text = Replace(txtStaffID.Text, "'", "")
        ' The characters are stripped from the text box itself, so the value stored in
        ' LoggedInStaffID is the stripped text rather than what was typed.
        txtStaffID.Text = Replace(txtStaffID.Text, ";", "")
        txtStaffID.Text = Replace(txtStaffID.Text, " ", "")
        txtStaffID.Text = Replace(txtStaffID.Text, "%", "")

        ' See if the ID exists
        Dim iCount As Integer = 0
        iCount = GetStaffCount("Select Count(*) From Staff Where STAFStaffID = @StaffID", _
                               New SqlClient.SqlParameter("@StaffID", txtStaffID.Text))
        If iCount = 0 Then
            lblMessage.Text = "Unrecognized ID"
            txtStaffID.Focus()
            Exit Sub
        End If

        Dim strSQL As System.Text.StringBuilder = New System.Text.StringBuilder
        ' The symmetric key is opened in the same batch as the query because DECRYPTBYKEY returns
        ' NULL unless the key is open in that session. The decrypted PIN is converted to
        ' VARCHAR(30) and compared with the typed password as plain text.
        strSQL.Append("OPEN SYMMETRIC KEY PDExpressEncryptionKey DECRYPTION ")
        strSQL.Append("BY CERTIFICATE PDExpressEncryptionCertificate ")
        strSQL.Append("Select Count(*) From Staff Where STAFStaffID = @StaffID AND ")
        strSQL.Append("CONVERT(VARCHAR(30),DECRYPTBYKEY(STAFPIN_Encrypted)) = @Password")

        ' See if the ID AND Password exists
        Dim iPasswordCount As Integer = 0
        iPasswordCount = GetStaffCount(strSQL.ToString, _
                                       New SqlClient.SqlParameter("@StaffID", txtStaffID.Text), _
                                       New SqlClient.SqlParameter("@Password", txtPassword.Text))
        If iPasswordCount = 0 Then
            lblMessage.Text = "Unrecognized Password"
            txtPassword.Focus()
            Exit Sub
        End If

        ' Set the variable
        startup.LoggedInStaffID = txtStaffID.Text

        Dim objMain As Windows.Forms.Form
        objMain = frmMain
        objMain.Show()
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Opens a new connection for each call, and the Using blocks close it even on error. The
    ''' parameters are added to the command as given, and the single value returned is converted
    ''' with CInt.
    ''' </summary>
    Private Function GetStaffCount(ByVal sql As String, ByVal ParamArray parameters() As SqlClient.SqlParameter) As Integer
        Using dbConn As New SqlClient.SqlConnection(startup.cnString)
            dbConn.Open()
            Using dbCmd As New SqlClient.SqlCommand(sql, dbConn)
                dbCmd.CommandType = CommandType.Text
                dbCmd.Parameters.AddRange(parameters)
                Return CInt(dbCmd.ExecuteScalar())
            End Using
        End Using
    End Function
End Class
