' Starts the import program: it reads SQL Server settings, builds a connection string, confirms
' the database answers, checks the stored license key, then opens the login form. Any failed step
' shows a message box, calls Application.Exit and stops. The public fields keep the connection
' string and credentials for code elsewhere. Main passes True so a message loop is started;
' RunMain(False) only shows the form on a loop already running.
Imports System.Windows.Forms
Imports Telerik.WinControls
Imports System.Data
Imports System.Data.SqlClient
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Themes 
Imports Telerik.WinControls.Localization
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model


Module startup
    ''' <summary>
    ''' Stays empty until RunMain builds it from the settings below.
    ''' </summary>
    public cnString As String = ""
    Public SQLServerName as String = ""
    Public SQLDatabaseName as String = ""
    Public SQLLoginID as String = ""
    Public SQLLoginPassword as String = ""
    Public tblDictionary As New DataTable
    Public LoggedInStaffID As String = ""
    <STAThread()> _
    Public Sub Main()
        RunMain(True)
    End Sub

    Public Sub RunMain(ByVal StartThread As Boolean)
        SQLServerName = Common.GetAppSetting("SQLServerName")
        SQLDatabaseName = Common.GetAppSetting("SQLDatabaseName")
        SQLLoginID = Common.GetAppSetting("SQLLoginID")
        SQLLoginPassword = Common.GetAppSetting("SQLLoginPassword")    
        ' UCase makes the sentinel match case-insensitive; only the server name is tested against
        ' it.
        If UCase(SQLServerName) = "KEY NOT FOUND" Then
            msgbox("The pdexpress.config settings file is missing or invalid.",, "Unable to Start PDExpress Import")
            Application.Exit()
            Exit Sub
        End If

        ' Uses SQL login credentials; server "S" and database "D" give
        ' "server=S;database=D;uid=...;pwd=...;".
        cnString = "server=" & SQLServerName & ";" & "database=" & SQLDatabaseName & ";" & "uid=" & SQLLoginID & ";" & "pwd=" & SQLLoginPassword & ";"

        'Make sure we have a valid connection.
        Dim lCnt As Integer = 0
        Try
            ' A zero count from an empty MPDC table is handled the same as a failed connection.
            lCnt = Common.GetCount("Select count(*) from MPDC", cnString)
            If lCnt = 0 Then
                msgbox("Unable to connect to the PDExpress database using the settings in the pdexpress.config file.",, "Unable to Start PDExpress Import")
                Application.Exit()
                Exit Sub
            End If
        Catch
            msgbox("Unable to connect to the PDExpress database using the settings in the pdexpress.config file.",, "Unable to Start PDExpress Import")
            Application.Exit()
            Exit Sub
        End Try

        Dim iCnt As Integer = 0
        ' Counting first ensures GetValue below runs only when the license row exists.
        iCnt = Common.GetCount("Select count(*) from DIST Where DISTKey = 'LICENSEKEY'", cnString)
        If iCnt = 0 Then 'If no license key found, don't start
            msgbox("This software requires a valid software license key." & vbcrlf & _
            "Update your key in PDExpress Web Administration. Log in and then run http://servername/pdexpress/admin/licensekey.aspx where servername is the name of the server hosting the PDExpress Web application.", MsgBoxStyle.Information, "PDExpress License Key")
            Application.Exit()
            Exit Sub
        End If



        Dim StrLicenseKey As String = Common.GetValue("Select DISTData From DIST Where DISTKey = 'LICENSEKEY'", cnString)
        If Common.IsValidLicenseKey(StrLicenseKey) Then 'If valid license key found, load form
            LaunchApp(StartThread)
        Else
            msgbox("This software requires a valid software license key." & vbcrlf & _
            "Update your key in PDExpress Web Administration. Log in and then run http://servername/pdexpress/admin/licensekey.aspx where servername is the name of the server hosting the PDExpress Web application.", MsgBoxStyle.Information, "PDExpress License Key")
            Application.Exit()
            Exit Sub
        End If              
    End Sub

    Public Sub LaunchApp(ByVal StartThread As Boolean)
        If StartThread Then
            ' Application.Run blocks until the form closes, while Show returns at once.
            Application.Run(frmLogin)
        Else
            frmLogin.Show()
        End If
    End Sub
End Module
