''' <summary>
''' Lets the user edit the database connection settings, loading the current values on open. Save
''' builds a connection string from the text boxes and tests it with a count query. Only if no
''' exception is thrown does it write the values back and re-run the startup checks. Cancel hides
''' the form and ends the application unless the main form is already showing.
''' </summary>
Public Class frmSettings

    Private Sub frmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtServer.Text = GetAppSetting("SQLServerName")
        txtDatabase.Text = GetAppSetting("SQLDatabaseName")
        txtSQLLoginID.Text = GetAppSetting("SQLLoginID")
        txtSQLLoginPassword.Text = GetAppSetting("SQLLoginPassword")
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        SQLServerName = txtServer.Text
        SQLDatabaseName = txtDatabase.Text
        SQLLoginID = txtSQLLoginID.Text
        SQLLoginPassword = txtSQLLoginPassword.Text
        cnString = "server=" & SQLServerName & ";database=" & SQLDatabaseName & ";uid=" & SQLLoginID & ";pwd=" & SQLLoginPassword & ";"
        Dim i As Integer = 0

        Try
            ' Only an exception counts as failure here; unlike RunMain, a zero count is accepted.
            i = GetCount("Select count(*) from MPDC", cnString)

            UpdateAppSetting("SQLServerName", txtServer.Text)
            UpdateAppSetting("SQLDatabaseName", txtDatabase.Text)
            UpdateAppSetting("SQLLoginID", txtSQLLoginID.Text)
            UpdateAppSetting("SQLLoginPassword", txtSQLLoginPassword.Text)
            UpdateAppSetting("FirstTime", "False")
            Me.Hide()
            ' False because this form's message loop is already running, so RunMain must show a
            ' form rather than call Application.Run again.
            RunMain(False)

        Catch ex As Exception
            MsgBox("Unable to connect to the PDExpress database using these settings.", MsgBoxStyle.OkOnly, "Unable to Connect to PDExpress")
        End Try


    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()

        ' With no visible main form, hiding this form would leave nothing open, so the application
        ' is ended.
        If Not My.Forms.frmMain.Visible Then
            Application.Exit()
        End If

    End Sub

End Class
