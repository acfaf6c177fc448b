''' <summary>
''' Reads the SQL Server connection settings into shared module fields, builds the connection
''' string, and checks that the database can be reached and has a VERSION entry of 2009 or later
''' before opening the main form. A missing server setting or a failed connection shows a message
''' and exits. A version that is too old sends the user to frmSettings instead. StartThread picks
''' between starting a new message loop with Application.Run and simply showing a form. The second
''' choice lets frmSettings call RunMain again while its own loop is already running.
''' </summary>
Module startup
    Public cnString As String = ""
    Public SQLServerName As String = ""
    Public SQLDatabaseName As String = ""
    Public SQLLoginID As String = ""
    Public SQLLoginPassword As String = ""

    Public tblDictionary As New DataTable()
#Region "Start"

    <STAThread()> _
    Public Sub Main()
        RunMain(True)
    End Sub

    Public Sub RunMain(ByVal StartThread As Boolean)
        SQLServerName = GetAppSetting("SQLServerName")
        SQLDatabaseName = GetAppSetting("SQLDatabaseName")
        SQLLoginID = GetAppSetting("SQLLoginID")
        SQLLoginPassword = GetAppSetting("SQLLoginPassword")

        ' UCase makes the check case-insensitive; only the server name is checked for the KEY NOT
        ' FOUND value, not the other three settings.
        If UCase(SQLServerName) = "KEY NOT FOUND" Then
            MsgBox("The pdexpress.config settings file is missing or invalid.", MsgBoxStyle.OkOnly, "Unable to Start PDExpress Mass Change ID")
            Application.Exit()
            Exit Sub
        End If

        cnString = "server=" & SQLServerName & ";database=" & SQLDatabaseName & ";uid=" & SQLLoginID & ";pwd=" & SQLLoginPassword & ";"
        Dim i As Integer = 0
        Try
            i = GetCount("Select count(*) from MPDC", cnString)

            ' An empty MPDC table is treated the same as a failed connection, so the program will
            ' not start against it.
            If i = 0 Then
                MsgBox("Unable to connect to the PDExpress database using the settings in the pdexpress.config file.", MsgBoxStyle.OkOnly, "Unable to Start PDExpress Mass Change ID")
                Application.Exit()
                Exit Sub
            End If
        Catch
            MsgBox("Unable to connect to the PDExpress database using the settings in the pdexpress.config file.", MsgBoxStyle.OkOnly, "Unable to Start PDExpress Mass Change ID")
            Application.Exit()
            Exit Sub
        End Try

        'Test for the existence of the PDExpress tables
        Dim s As String = ""
        Dim j As Integer = 0

        s = GetValue("Select DISTData From DIST Where DISTKey = 'VERSION'", cnString)
        If s = "" Then
            j = 0
        Else
            ' The first four characters are converted to a number, so a value such as "2009..."
            ' gives 2009; an empty value falls through as 0 and fails the next check.
            j = Left(s, 4)
        End If

        If j < 2009 Then
            MsgBox("This program requires a database that has been upgraded to PDExpress 2009 or later.", MsgBoxStyle.OkOnly, "Unable to Start Mass Change ID Program")

            ' Called from Main this starts the message loop with frmSettings; called from
            ' frmSettings it only re-shows that form.
            If StartThread = True Then
                Application.Run(frmSettings)
            Else
                frmSettings.Show()
            End If

            Exit Sub
        End If

        'Now all checks are complete, start the program
        If StartThread = True Then
            Application.Run(frmMain)
        Else
            frmMain.Show()
        End If
    End Sub

#End Region

End Module
