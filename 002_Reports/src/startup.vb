' Reads the connection settings into module-level fields, builds a SQL Server connection string
' and probes the database by counting rows in MPDC. It then makes sure a system ODBC DSN under
' HKEY_LOCAL_MACHINE points at the same server and database, and checks that a LICENSEKEY row
' exists in DIST and validates it. Only when all of that passes is the login form shown.
' CreateODBCDSN reads SQLServerName and SQLDatabaseName, so it must run after RunMain has filled
' them. Each failure shows a message box, calls Application.Exit and returns without launching the
' form.
Imports System.Data.SqlClient
Imports Microsoft.Win32

Module startup
    ''' <summary>
    ''' Stays empty until RunMain gets past the config check; the later GetCount and GetValue calls
    ''' all receive it as their connection string.
    ''' </summary>
    Public cnString As String = ""
    Public SQLServerName As String = ""
    Public SQLDatabaseName As String = ""
    Public SQLLoginID As String = ""
    Public SQLLoginPassword As String = ""
    Public ODBCDSN As String = ""
    Public tblDictionary As New DataTable
    Public LoggedInStaffID As String = ""

    <STAThread()>
    Public Sub Main()
        ' True makes LaunchApp start a message loop with Application.Run; RunMain(False) suits a
        ' caller that already runs a loop and only needs the login form shown.
        RunMain(True)
    End Sub

    Public Sub RunMain(ByVal StartThread As Boolean)
        ' ** Read in the pdexpress.config file
        SQLServerName = GetAppSetting("SQLServerName")
        SQLDatabaseName = GetAppSetting("SQLDatabaseName")
        SQLLoginID = GetAppSetting("SQLLoginID")
        SQLLoginPassword = GetAppSetting("SQLLoginPassword")
        'dsn is required for old Crystal Reports
        ODBCDSN = GetAppSetting("ODBCDataSourceName")

        ' Only the server name is checked here, and the comparison ignores letter case; missing
        ' database, login or DSN settings are not caught at this point.
        If UCase(SQLServerName) = "KEY NOT FOUND" Then
            MsgBox("The pdexpress.config settings file is missing or invalid.", MsgBoxStyle.OkOnly, "Unable to Start PDExpress Reports")
            Application.Exit()
            Exit Sub
        End If

        ' ** Now create the connection string 
        cnString = "server=" & SQLServerName & ";database=" & SQLDatabaseName & ";uid=" & SQLLoginID & ";pwd=" & SQLLoginPassword & ";"

        ' ** First see if the server specified an exist.
        ' ** If it does not, we will get an error
        Dim count As Integer = 0
        Try
            ' A zero count and a thrown exception, such as from a wrong server or login, get the
            ' same message, so an empty MPDC table also stops startup.
            count = GetCount("Select count(*) from MPDC", cnString)
            If count = 0 Then
                MsgBox("Unable to connect to the PDExpress database using the settings in the pdexpress.config file.", MsgBoxStyle.OkOnly, "Unable to Start PDExpress Reports")
                Application.Exit()
                Exit Sub
            End If
        Catch
            MsgBox("Unable to connect to the PDExpress database using the settings in the pdexpress.config file.", MsgBoxStyle.OkOnly, "Unable to Start PDExpress Reports")
            Application.Exit()
            Exit Sub
        End Try

        ' ** See if the ODBC DSN is created for the server support old Crystal Reports
        If Not CreateODBCDSN(ODBCDSN) Then Exit Sub

        ' ** Read in the license key
        Dim Count2 As Integer = 0
        ' The row is counted first so that GetValue below only runs when a LICENSEKEY row is
        ' present.
        Count2 = GetCount("Select count(*) from DIST Where DISTKey = 'LICENSEKEY'", cnString)
        If Count2 = 0 Then
            MsgBox("This software requires a valid software license key." & vbCrLf & _
                   "Update your key in PDExpress Web Administration. Log in and then run " & _
                   "http://servername/pdexpress/admin/licensekey.aspx where servername is the name of the server hosting the PDExpress Web application.", MsgBoxStyle.Information, "PDExpress License Key")
            Application.Exit()
            Exit Sub
        End If

        Dim LicenseKey As String
        LicenseKey = GetValue("Select DISTData From DIST Where DISTKey = 'LICENSEKEY'", cnString)

        ' ** Validate the license
        If IsValidLicenseKey(LicenseKey) Then
            ' ** calls main form and begins.
            LaunchApp(StartThread)
        Else
            MsgBox("This software requires a valid software license key." & vbCrLf & _
                   "Update your key in PDExpress Web Administration. Log in and then run " & _
                   "http://servername/pdexpress/admin/licensekey.aspx where servername is the name of the server hosting the PDExpress Web application.", MsgBoxStyle.Information, "PDExpress License Key")
            Application.Exit()
            Exit Sub
        End If

    End Sub

    Public Sub LaunchApp(ByVal StartThread As Boolean)
        If StartThread Then
            ' My.Forms returns the project's default frmLogin instance, so both branches work with
            ' that same form object.
            Dim LoginForm As Form = My.Forms.frmLogin
            Application.Run(LoginForm)
        Else
            Dim LoginForm As Form = My.Forms.frmLogin
            LoginForm.Show()

        End If
    End Sub

    ''' <summary>
    ''' Writes under HKEY_LOCAL_MACHINE, so this needs rights to change the system ODBC settings.
    ''' False when the DSN could not be written; the application is then ending.
    ''' </summary>
    Public Function CreateODBCDSN(ByVal DSNName As String) As Boolean
        ' Any exception in the registry work lands in the Catch block, which always reports
        ' restricted permission whatever the real cause was.
        Try
            ' Local Machine (Web Server): HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI
            Dim RegKey_LocalODBC As RegistryKey
            Dim RegKey_LocalMachine As RegistryKey
            RegKey_LocalMachine = Registry.LocalMachine
            RegKey_LocalODBC = RegKey_LocalMachine.OpenSubKey("Software\ODBC\ODBC.INI", True)

            ' Existance of ODBC.INI - Error Check
            If IsNothing(RegKey_LocalODBC) Then
                MsgBox("Unable to create ODBC System DSN because the ODBC.INI registry entry does not exist.", MsgBoxStyle.Information, "Unable to Create ODBC DSN")
                Application.Exit()
                ' Leaving without assigning a result makes the function return False, which makes
                ' RunMain stop.
                Exit Function
            End If

            ' Existence of the DSN key under ODBC.INI
            Dim RegKey_Sources As RegistryKey
            ' Nothing here means the DSN key does not exist yet, so it is created; otherwise its
            ' values are overwritten.
            RegKey_Sources = RegKey_LocalMachine.OpenSubKey("Software\ODBC\ODBC.INI\" & ODBCDSN, True)
            If IsNothing(RegKey_Sources) Then
                ' Create Data Source Key
                RegKey_LocalODBC.CreateSubKey(ODBCDSN).Close()
                RegKey_LocalODBC.Flush()

                ' Assign settings to registry
                Dim RegKey_Source As RegistryKey
                RegKey_Source = RegKey_LocalMachine.OpenSubKey("Software\ODBC\ODBC.INI\" & ODBCDSN, True)
                RegKey_Source.SetValue("Database", SQLDatabaseName)
                RegKey_Source.SetValue("Driver", "C:\WINDOWS\system32\sqlsrv32.dll")
                RegKey_Source.SetValue("LastUser", "pdexpress")
                RegKey_Source.SetValue("Server", SQLServerName)
                RegKey_Source.Flush()
                RegKey_Source.Close()
            Else
                ' DSN exists, update its settings
                RegKey_Sources.Close()
                ' Reopening the existing key gives a fresh writable handle; the four values are
                ' rewritten on every start so the DSN follows the current config.
                RegKey_Sources = RegKey_LocalMachine.OpenSubKey("Software\ODBC\ODBC.INI\" & ODBCDSN, True)

                RegKey_Sources.SetValue("Database", SQLDatabaseName)
                RegKey_Sources.SetValue("Driver", "C:\WINDOWS\system32\sqlsrv32.dll")
                RegKey_Sources.SetValue("LastUser", "pdexpress")
                RegKey_Sources.SetValue("Server", SQLServerName)
                RegKey_Sources.Flush()
                RegKey_Sources.Close()
            End If
            RegKey_LocalODBC.Close()
            ' True is set only after the DSN key and ODBC.INI have both been written and closed.
            CreateODBCDSN = True
        Catch
            MsgBox("Unable to create ODBC System DSN because permission to the user's Registry (HKEY_Local_Machine\Software\ODBC\ODBC.INI) is restricted.", MsgBoxStyle.Information, "Unable to Create ODBC DSN")
            Application.Exit()
            Exit Function
        End Try
    End Function

End Module
