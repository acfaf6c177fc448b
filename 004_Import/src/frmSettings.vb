''' <summary>
''' Edits the SQL Server connection settings kept as application settings. Load fills the text boxes
''' from the saved values. Save builds a connection string from the typed values and tests it with a
''' count query against MPDC. Only on success does it copy the values into the shared globals and
''' cnString, persist them, set FirstTime to False and call RunMain(False). A failed test shows a
''' message and leaves the form open with nothing changed.
''' </summary>
Public Class frmSettings

    Private Sub frmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        txtServer.Text = GetAppSetting("SQLServerName")
        txtDatabase.Text = GetAppSetting("SQLDatabaseName")
        txtSQLLoginID.Text = GetAppSetting("SQLLoginID")
        txtSQLLoginPassword.Text = GetAppSetting("SQLLoginPassword")

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' These globals and cnString take the typed values only once the test passes.
        Dim cnTest As String = "server=" & txtServer.Text & ";database=" & txtDatabase.Text & ";uid=" & txtSQLLoginID.Text & ";pwd=" & txtSQLLoginPassword.Text & ";"
        Dim cnt As Integer = 0
        Try
            ' If GetCount throws, control jumps to Catch before any global or saved setting is
            ' touched, so they keep their old values.
            cnt = GetCount("Select count(*) from MPDC", cnTest)
            SQLServerName = txtServer.Text
            SQLDatabaseName = txtDatabase.Text
            SQLLoginID = txtSQLLoginID.Text
            SQLLoginPassword = txtSQLLoginPassword.Text
            cnString = cnTest

            UpdateAppSetting("SQLServerName", txtServer.Text)
            UpdateAppSetting("SQLDatabaseName", txtDatabase.Text)
            UpdateAppSetting("SQLLoginID", txtSQLLoginID.Text)
            UpdateAppSetting("SQLLoginPassword", txtSQLLoginPassword.Text)
            ' FirstTime is cleared only after a connection has succeeded.
            UpdateAppSetting("FirstTime", "False")
            ' The form is hidden rather than closed before RunMain is called.
            Me.Hide()
            RunMain(False)
            Exit Sub
        Catch ex As Exception
            MsgBox("Unable to connect to the PDExpress database using these settings.", MsgBoxStyle.OkOnly, "Unable to Connect to PDExpress")
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub
End Class
