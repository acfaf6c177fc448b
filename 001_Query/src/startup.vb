''' <summary>
''' Starts the Query program: RunMain reads the connection and display settings through
''' Common.GetAppSetting into the module's public fields, builds the SQL Server connection string,
''' checks that the database answers, then reads the licence key from DIST and opens frmLogin only
''' if it is valid. A check that fails shows a message box, calls Application.Exit and leaves
''' RunMain before any later step. The rest of the program reads these fields, cnString above all,
''' after RunMain sets them. Main passes True so Application.Run owns the message loop;
''' RunMain(False) shows the login form on a loop already running.
''' </summary>
Module startup
    Public cnString As String = ""
    Public SQLServerName As String = ""
    Public SQLDatabaseName As String = ""
    Public SQLLoginID As String = ""
    Public SQLLoginPassword As String = ""
    Public LoggedInStaffID As String = ""
    Public ReportDesignAllowed As Boolean = False
    Public ShowPasswords As Boolean = False
    Public ShowSSNs As Boolean = False

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment on the UI thread for OLE features such as
    ''' the clipboard and drag and drop.
    ''' </summary>
    <STAThread()> _
    Public Sub Main()
        RunMain(True)
    End Sub

    Public Sub RunMain(ByVal StartThread As Boolean)
        SQLServerName = Common.GetAppSetting("SQLServerName")
        SQLDatabaseName = Common.GetAppSetting("SQLDatabaseName")
        SQLLoginID = Common.GetAppSetting("SQLLoginID")
        SQLLoginPassword = Common.GetAppSetting("SQLLoginPassword")
        ' Only the exact text "True" turns these on; "true" or a missing key gives False.
        ShowPasswords = (Common.GetAppSetting("ShowPasswords") = "True")
        ShowSSNs = (Common.GetAppSetting("ShowSSNs") = "True")
        ' Only the server name is tested for the not-found text, and in any letter case.
        If UCase(SQLServerName) = "KEY NOT FOUND" Then
            MsgBox("The pdexpress.config settings file is missing or invalid.", , "Unable to Start PDExpress Query")
            Application.Exit()
            ' Application.Exit does not end this method, so Exit Sub keeps the queries below from
            ' running.
            Exit Sub
        End If

        cnString = "server=" & SQLServerName & ";" & "database=" & SQLDatabaseName & ";" & "uid=" & SQLLoginID & ";" & "pwd=" & SQLLoginPassword & ";"

        'Make sure we have a valid connection.
        Dim lCnt As Integer = 0
        Try
            lCnt = Common.GetCount("Select count(*) from MPDC", cnString)
            ' An empty MPDC table counts as a failed connection too.
            If lCnt = 0 Then
                MsgBox("Unable to connect to the PDExpress database using the settings in the pdexpress.config file.", , "Unable to Start PDExpress Query")
                Application.Exit()
                Exit Sub
            End If
        Catch
            MsgBox("Unable to connect to the PDExpress database using the settings in the pdexpress.config file.", , "Unable to Start PDExpress Query")
            Application.Exit()
            Exit Sub
        End Try

        Dim iCnt As Integer = 0
        ' This runs outside the Try, so a database error here leaves RunMain as an exception
        ' instead of a message box.
        iCnt = Common.GetCount("Select count(*) from DIST Where DISTKey = 'LICENSEKEY'", cnString)
        If iCnt = 0 Then 'If no license key found, don't start
            MsgBox("This software requires a valid software license key." & vbCrLf & _
            "Update your key in PDExpress Web Administration. Log in and then run http://servername/pdexpress/admin/licensekey.aspx where servername is the name of the server hosting the PDExpress Web application.", MsgBoxStyle.Information, "PDExpress License Key")
            Application.Exit()
            Exit Sub
        End If

        Dim StrLicenseKey As String = Common.GetValue("Select DISTData From DIST Where DISTKey = 'LICENSEKEY'", cnString)
        If Common.IsValidLicenseKey(StrLicenseKey) Then 'If valid license key found, load form
            ReportDesignAllowed = Common.HasReportingFeature(StrLicenseKey)
            LaunchApp(StartThread)
        Else
            MsgBox("This software requires a valid software license key." & vbCrLf & _
            "Update your key in PDExpress Web Administration. Log in and then run http://servername/pdexpress/admin/licensekey.aspx where servername is the name of the server hosting the PDExpress Web application.", MsgBoxStyle.Information, "PDExpress License Key")
            Application.Exit()
            Exit Sub
        End If
    End Sub

    Public Sub LaunchApp(ByVal StartThread As Boolean)
        If StartThread Then
            Application.Run(frmLogin)
        Else
            frmLogin.Show()
        End If
    End Sub
End Module
