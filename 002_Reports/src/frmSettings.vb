Public Class frmSettings

    Private Sub frmSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.txtServer.Text = GetAppSetting("SQLServerName")
        Me.txtDatabase.Text = GetAppSetting("SQLDatabaseName")
        Me.txtSQLLoginID.Text = GetAppSetting("SQLLoginID")
        Me.txtSQLLoginPassword.Text = GetAppSetting("SQLLoginPassword")
        Me.txtODBCDSN.Text = GetAppSetting("ODBCDataSourceName")
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' The startup fields change even when the test later fails.
        startup.SQLServerName = Me.txtServer.Text
        startup.SQLDatabaseName = Me.txtDatabase.Text
        startup.SQLLoginID = Me.txtSQLLoginID.Text
        startup.SQLLoginPassword = Me.txtSQLLoginPassword.Text
        startup.ODBCDSN = Me.txtODBCDSN.Text

        startup.cnString = "server=" & startup.SQLServerName & ";database=" & startup.SQLDatabaseName & ";uid=" & startup.SQLLoginID _
                    & ";pwd=" & startup.SQLLoginPassword & ";"

        Dim nCount As Integer = 0

        Try
            ' The test query runs before anything is saved, so a failed connection leaves the
            ' stored settings and the DSN unchanged and keeps the dialog open.
            nCount = GetCount("Select count(*) from MPDC", startup.cnString)
            Common.UpdateAppSetting("SQLServerName", Me.txtServer.Text)
            Common.UpdateAppSetting("SQLDatabaseName", Me.txtDatabase.Text)
            Common.UpdateAppSetting("SQLLoginID", Me.txtSQLLoginID.Text)
            Common.UpdateAppSetting("SQLLoginPassword", Me.txtSQLLoginPassword.Text)
            Common.UpdateAppSetting("ODBCDataSourceName", Me.txtODBCDSN.Text)

            ' An exception from CreateODBCDSN or RunMain also lands in the catch and shows the
            ' connection message.
            CreateODBCDSN(Me.txtODBCDSN.Text)
            Me.Hide()
            RunMain(False)

        Catch ex As Exception
            MsgBox("Unable to connect to the PDExpress database using these settings.", MsgBoxStyle.OkOnly, "Unable to Connect to PDExpress")
        End Try

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()

        ' With frmMain not visible, Cancel ends the application.
        If Not My.Forms.frmMain.Visible Then
            Application.Exit()
        End If

    End Sub
End Class
