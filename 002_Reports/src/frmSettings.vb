''' <summary>
''' Lets the user edit SQL Server connection settings and an ODBC data source name, filling the
''' fields from stored app settings when the form loads. Save builds a connection string from the
''' fields and tests it with a row count on MPDC. If the test passes, Save copies the values into
''' startup, persists them and creates the DSN, then hides the form and calls RunMain(False).
''' </summary>
Public Class frmSettings

    Private Sub frmSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.txtServer.Text = GetAppSetting("SQLServerName")
        Me.txtDatabase.Text = GetAppSetting("SQLDatabaseName")
        Me.txtSQLLoginID.Text = GetAppSetting("SQLLoginID")
        Me.txtSQLLoginPassword.Text = GetAppSetting("SQLLoginPassword")
        Me.txtODBCDSN.Text = GetAppSetting("ODBCDataSourceName")
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Plain concatenation, so server S and database D give
        ' "server=S;database=D;uid=...;pwd=...;".
        Dim cnTest As String = "server=" & Me.txtServer.Text & ";database=" & Me.txtDatabase.Text & ";uid=" & Me.txtSQLLoginID.Text _
                    & ";pwd=" & Me.txtSQLLoginPassword.Text & ";"

        Dim nCount As Integer = 0

        Try
            ' The test query runs before anything is set or saved, so a failed connection leaves the
            ' startup fields, the stored settings and the DSN unchanged and keeps the dialog open.
            nCount = GetCount("Select count(*) from MPDC", cnTest)
        Catch ex As Exception
            MsgBox("Unable to connect to the PDExpress database using these settings.", MsgBoxStyle.OkOnly, "Unable to Connect to PDExpress")
            Exit Sub
        End Try

        startup.SQLServerName = Me.txtServer.Text
        startup.SQLDatabaseName = Me.txtDatabase.Text
        startup.SQLLoginID = Me.txtSQLLoginID.Text
        startup.SQLLoginPassword = Me.txtSQLLoginPassword.Text
        startup.ODBCDSN = Me.txtODBCDSN.Text
        ' cnString keeps the exact string that just passed the test.
        startup.cnString = cnTest

        Common.UpdateAppSetting("SQLServerName", Me.txtServer.Text)
        Common.UpdateAppSetting("SQLDatabaseName", Me.txtDatabase.Text)
        Common.UpdateAppSetting("SQLLoginID", Me.txtSQLLoginID.Text)
        Common.UpdateAppSetting("SQLLoginPassword", Me.txtSQLLoginPassword.Text)
        Common.UpdateAppSetting("ODBCDataSourceName", Me.txtODBCDSN.Text)

        ' A DSN failure comes after startup and the stored settings are already updated, so the
        ' form stays open without RunMain.
        If Not CreateODBCDSN(Me.txtODBCDSN.Text) Then Exit Sub
        Me.Hide()
        RunMain(False)

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()

        ' With frmMain not visible, Cancel ends the application.
        If Not My.Forms.frmMain.Visible Then
            Application.Exit()
        End If

    End Sub
End Class
