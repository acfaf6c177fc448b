Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports Reports
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' The "Db" collection makes xUnit run these tests one at a time with any other class in that
''' collection. They need this because they all change the shared startup fields, the config file,
''' the registry, the temp folder under the start-up path and the same database.
''' </summary>
<Collection("Db")>
Public Class ReportsTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own empty
    ''' folder under the system temp path, named by a fresh GUID, and Dispose deletes it with
    ''' everything in it.
    ''' </summary>
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "reports-tests-" & Guid.NewGuid().ToString("N"))).FullName
    ''' <summary>
    ''' A layout as the designed formats store it: the SQL query, a "|" separator, then the band and
    ''' field lines. The query keeps only staff IDs beginning with "rr", the prefix every test here
    ''' gives the staff it inserts, so a preview shows the header label "Staff names" followed by
    ''' rows such as "rr3 Last rr3".
    ''' </summary>
    Private ReadOnly Layout As String = "Select STAFStaffID, STAFLastName From Staff Where STAFStaffID Like 'rr%' Order By STAFStaffID|/// <XRTypeInfo>" & vbCrLf &
        "Band=ReportHeader" & vbCrLf & "Label=Staff names" & vbCrLf & "Band=Detail" & vbCrLf & "Field=Query.STAFStaffID" & vbCrLf & "Field=Query.STAFLastName" & vbCrLf

    ' Starts behind the licence check: the settings as RunMain reads them, then the login form LaunchApp shows.
    Private Function Login(ByVal StaffID As String, Optional ByRef Shown As String = "") As frmMain
        ' These settings come from the config that Db writes, but the connection string is taken
        ' from Db directly rather than built from them.
        startup.SQLServerName = Common.GetAppSetting("SQLServerName")
        startup.SQLDatabaseName = Common.GetAppSetting("SQLDatabaseName")
        startup.SQLLoginID = Common.GetAppSetting("SQLLoginID")
        startup.SQLLoginPassword = Common.GetAppSetting("SQLLoginPassword")
        startup.ODBCDSN = Common.GetAppSetting("ODBCDataSourceName")
        startup.cnString = Db.ConnectionString
        startup.LaunchApp(False)
        Dim LoginForm As frmLogin = Reports.My.MyProject.Forms.frmLogin
        ' The password typed is the staff ID plus "pin", the same text NewStaff encrypts as the
        ' PIN, so the login matches for any staff ID inserted through NewStaff.
        LoginForm.txtStaffID.Text = StaffID
        LoginForm.txtPassword.Text = StaffID & "pin"
        ' Dialogs answers the message boxes the click raises with the given button; its Text is
        ' handed back through Shown so a caller can check, for example, the notice that no reports
        ' are assigned.
        Using Answers As New Dialogs("OK")
            LoginForm.btnLogin.PerformClick()
            Shown = Answers.Text
        End Using
        ' The main form is read from its default instance after the login, so the test drives the
        ' form the login opened.
        Return Reports.My.MyProject.Forms.frmMain
    End Function

    ' Drops the forms a test opened. Closing frmMain would call Application.Exit from its FormClosing, which
    ' under Mono raises FormClosing again until the stack overflows.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Setting a My.Forms default instance to Nothing disposes the form, so the next test's
        ' Login and upload click start from new instances instead of the state this test left.
        Reports.My.MyProject.Forms.frmUpload = Nothing
        Reports.My.MyProject.Forms.frmMain = Nothing
        Directory.Delete(Folder, True)
    End Sub

    Private Shared Sub NewStaff(ByVal StaffID As String)
        ' The key is opened in the same batch as the insert because ENCRYPTBYKEY needs the key
        ' open in the current session. The stored PIN is the staff ID plus "pin", the value Login
        ' types.
        Db.Scalar("OPEN SYMMETRIC KEY PDExpressEncryptionKey DECRYPTION BY CERTIFICATE PDExpressEncryptionCertificate " &
                  "Insert Into Staff (STAFStaffID, STAFLastName, STAFBuildingID, STAFPIN_Encrypted) Values (@p0, @p1, 'PDX', ENCRYPTBYKEY(KEY_GUID('PDExpressEncryptionKey'), @p2))",
                  StaffID, "Last " & StaffID, StaffID & "pin")
    End Sub

    ' A report as the web site stores one: Crystal templates as bytes, the others as layout text.
    Private Shared Function NewReport(ByVal Name As String, ByVal Format As String, ByVal Content As String, Optional ByVal ReportID As String = "S1", Optional ByVal UploadedBy As String = "pdexpress") As Integer
        ' Format "C" puts the content into RPTHReportFile as UTF-8 bytes with a null layout, and
        ' every other format puts it into RPTHReportLayout as text with a null file. CObj gives
        ' both branches of each If the type Object, and the upload date is the server's GETDATE().
        Db.Scalar("Insert Into RPTH (RPTHName, RPTHReportID, RPTHFormat, RPTHDateUploaded, RPTHReportFile, RPTHReportLayout, RPTHUploadedBy) Values (@p0, @p1, @p2, GETDATE(), @p3, @p4, @p5)",
                  Name, ReportID, Format, If(Format = "C", CObj(Encoding.UTF8.GetBytes(Content)), DBNull.Value), If(Format = "C", DBNull.Value, CObj(Content)), UploadedBy)
        ' The number is found again by name, so each call needs a name no other row uses, which is
        ' why names carry a prefix of their own such as "RR1".
        Return CInt(Db.Scalar("Select RPTHNumber From RPTH Where RPTHName = @p0", Name))
    End Function

    Private Shared Sub Grant(ByVal StaffID As String, ByVal ReportNumber As Integer)
        Db.Scalar("Insert Into SECR (SECRStaffID, SECRReportNumber) Values (@p0, @p1)", StaffID, ReportNumber)
    End Sub

    Private Shared Function Tree(ByVal Main As frmMain) As Telerik.WinControls.UI.RadTreeView
        Return CType(Hidden(Main, "treeReports"), Telerik.WinControls.UI.RadTreeView)
    End Function

    Private Shared Function Viewer(ByVal Main As frmMain) As CrystalDecisions.Windows.Forms.CrystalReportViewer
        Return CType(Hidden(Main, "crViewer"), CrystalDecisions.Windows.Forms.CrystalReportViewer)
    End Function

    Private Shared Function Hidden(ByVal Main As frmMain, ByVal Name As String) As Object
        ' Reads a non-public instance property of frmMain by name through reflection; a misspelled
        ' name makes GetProperty return Nothing, and the call then fails with a
        ' NullReferenceException.
        Return GetType(frmMain).GetProperty(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Main)
    End Function

    Private Shared Function CallPrivate(ByVal Main As frmMain, ByVal Name As String, ByVal ParamArray Args() As Object) As Object
        ' Invokes a non-public instance method with the arguments in order and returns its boxed
        ' result, or Nothing for a Sub.
        Return GetType(frmMain).GetMethod(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Main, Args)
    End Function

    ''' <summary>
    ''' CreateODBCDSN writes the data source under HKLM\Software\ODBC\ODBC.INI\&lt;name&gt;. The
    ''' second call, with a new server, checks that an existing entry is rewritten and not left as
    ''' it was.
    ''' </summary>
    <Fact>
    Public Sub StartCreatesThenUpdatesTheOdbcDataSource()
        startup.SQLDatabaseName = "PDExpress"
        startup.SQLServerName = "rr-server-1"
        startup.ODBCDSN = "RR DSN"
        startup.CreateODBCDSN(startup.ODBCDSN)
        Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\ODBC\ODBC.INI\RR DSN")
            ' Select keeps the order of the value names, so each expected string lines up with
            ' Database, Driver, LastUser and Server in turn.
            Assert.Equal({"PDExpress", "C:\WINDOWS\system32\sqlsrv32.dll", "pdexpress", "rr-server-1"},
                         {"Database", "Driver", "LastUser", "Server"}.Select(Function(n) CStr(Key.GetValue(n))))
        End Using
        startup.SQLServerName = "rr-server-2"
        startup.CreateODBCDSN(startup.ODBCDSN)
        Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\ODBC\ODBC.INI\RR DSN")
            Assert.Equal("rr-server-2", Key.GetValue("Server"))
        End Using
    End Sub

    ''' <summary>
    ''' TempExistsOrCreated returns True in both cases here: with the folder present it removes the
    ''' files inside it, and with the folder gone it creates it again.
    ''' </summary>
    <Fact>
    Public Sub TempFolderIsEmptiedOrCreated()
        Dim Temp As String = Path.Combine(Application.StartupPath, "temp")
        Directory.CreateDirectory(Temp)
        File.WriteAllText(Path.Combine(Temp, "old.rpt"), "old")
        Using Main As New frmMain
            Assert.True(CallPrivate(Main, "TempExistsOrCreated"))
            Assert.Empty(Directory.GetFiles(Temp))
            Directory.Delete(Temp)
            Assert.True(CallPrivate(Main, "TempExistsOrCreated"))
            Assert.True(Directory.Exists(Temp))
        End Using
    End Sub

    ''' <summary>
    ''' The first save uses a wrong password, so the connection check fails and neither the
    ''' connection string nor the config value changes. The second save succeeds, writes both the
    ''' config and the ODBC entry, and starts the application again. Db.WriteConfig in Finally
    ''' restores the config for the tests that follow.
    ''' </summary>
    <Fact>
    Public Sub SettingsSaveTheConfigAndTheOdbcDataSourceThenStartAgain()
        Dim Settings As frmSettings = Reports.My.MyProject.Forms.frmSettings
        Settings.Show()
        Try
            ' The server is written as address, comma, port, the form SQL Server accepts for a
            ' non-default port, and the DSN name matches the database name in the starting config.
            Assert.Equal({"127.0.0.1," & Db.Port, "PDExpress", "pdexpress", "PDExpress"}, {Settings.txtServer.Text, Settings.txtDatabase.Text, Settings.txtSQLLoginID.Text, Settings.txtODBCDSN.Text})
            Settings.txtODBCDSN.Text = "RR Settings"
            Settings.txtSQLLoginPassword.Text = "wrong"
            Dim Before As String = startup.cnString
            Using Answers As New Dialogs("OK")
                Settings.btnSave.PerformClick()
                Assert.Contains("Unable to connect to the PDExpress database using these settings.", Answers.Text)
            End Using
            Assert.Equal(Before, startup.cnString)
            Assert.Equal("PDExpress", Common.GetAppSetting("ODBCDataSourceName"))
            Settings.txtSQLLoginPassword.Text = "pdexpress"
            ' Saved, the start runs again and stops at the licence check (the database holds no key).
            Using Answers As New Dialogs("OK")
                Settings.btnSave.PerformClick()
                Assert.Contains("requires a valid software license key", Answers.Text)
            End Using
            ' The start's Application.Exit posts a quit message that would end the next modal loop at once.
            Application.DoEvents()
            Assert.Equal("RR Settings", Common.GetAppSetting("ODBCDataSourceName"))
            Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\ODBC\ODBC.INI\RR Settings")
                Assert.Equal("127.0.0.1," & Db.Port, Key.GetValue("Server"))
            End Using
        Finally
            Db.WriteConfig()
        End Try
    End Sub

    ''' <summary>
    ''' Of the four reports only three are granted. Of those, the tree lists just the designed (A)
    ''' and Crystal (C) ones, sorted by name so "RR1 Names" comes before "RR1 Roster"; the template
    ''' (T) and the ungranted report never appear.
    ''' </summary>
    <Fact>
    Public Sub ListsTheUsersReportsWithUserDefinedOnesInBlue()
        NewStaff("rr1")
        Dim Crystal As Integer = NewReport("RR1 Roster", "C", "Roster")
        Dim Designed As Integer = NewReport("RR1 Names", "A", Layout, "U1")
        Dim Template As Integer = NewReport("RR1 Template", "T", Layout, "U2")
        NewReport("RR1 Other", "C", "Other")
        Dim Shown As String = ""
        Dim Main As frmMain = Login("rr1", Shown)
        Assert.Contains("No reports have been assigned to your security profile.", Shown)
        ' Before any grant, the login shows the no-reports notice and leaves the tree empty; the
        ' Refresh click then reloads it after the grants.
        Assert.Equal(0, Tree(Main).Nodes.Count)
        Grant("rr1", Crystal)
        Grant("rr1", Designed)
        Grant("rr1", Template)
        Main.btnRefresh.PerformClick()
        Dim Nodes = Tree(Main).Nodes.Cast(Of TreeNode)()
        Assert.Equal({"RR1 Names (" & Designed & ")", "RR1 Roster (" & Crystal & ")"}, Nodes.Select(Function(n) n.Text))
        Assert.Equal({Color.Blue, Color.Black}, Nodes.Select(Function(n) n.ForeColor))
        ' Each node's Tag is "number|format", e.g. "12|A" for a designed report numbered 12, and
        ' its text is the name with the number in parentheses.
        Assert.Equal({Designed & "|A", Crystal & "|C"}, Nodes.Select(Function(n) n.Tag.ToString))
    End Sub

    <Fact>
    Public Sub RunsACrystalReportWithTheDistrictNameAndTheSettingsLogon()
        NewStaff("rr2")
        ' The template names a DISTRICTNAME parameter, a Staff table and a line that prints the
        ' parameter, so the viewer's text shows both the district filled in and the logon applied
        ' to the table.
        Dim Template As String = "Parameter: DISTRICTNAME" & vbCrLf & "Table: Staff" & vbCrLf & "District: {?DISTRICTNAME}"
        Grant("rr2", NewReport("RR2 Crystal", "C", Template))
        Dim Main As frmMain = Login("rr2")
        Tree(Main).SelectedNode = Tree(Main).Nodes(0)
        Main.btnRun.PerformClick()
        Dim Text As String = Viewer(Main).Controls(0).Text
        ' The expected district is the DISTData of the DISTName row in DIST, followed by a line
        ' break, so it must appear as a whole line.
        Assert.Contains("District: " & Db.Scalar("Select DISTData From DIST Where DISTKey = 'DISTName'").ToString & vbCrLf, Text)
        Assert.Contains("Table Staff: server PDExpress, database PDExpress, user pdexpress", Text)
        ' Single requires exactly one file in the temp folder, so this holds only if the run
        ' empties the folder before writing the template there; that file must equal the stored
        ' bytes unchanged.
        Assert.Equal(Template, File.ReadAllText(Directory.GetFiles(Path.Combine(Application.StartupPath, "temp")).Single()))
    End Sub

    ''' <summary>
    ''' Only the parameter names DISTRICTNAME and District Name receive the district as their
    ''' current value; a parameter named District is left with no value.
    ''' </summary>
    <Theory>
    <InlineData("DISTRICTNAME", True)>
    <InlineData("District Name", True)>
    <InlineData("District", False)>
    Public Sub FillsOnlyTheDistrictNameParameter(ByVal Name As String, ByVal Filled As Boolean)
        Dim Template As String = Path.Combine(Folder, "district.rpt")
        File.WriteAllText(Template, "Parameter: " & Name & vbCrLf & "Table: Staff" & vbCrLf & "{?" & Name & "}")
        ' This test never logs in, so the connection string is set here before the form is built.
        startup.cnString = Db.ConnectionString
        Using Main As New frmMain
            Dim Document As New ReportDocument
            Document.Load(Template)
            CallPrivate(Main, "ReplaceDistrictName", Document)
            Dim Fields = Viewer(Main).ParameterFieldInfo.Where(Function(f) f.Name = Name)
            Assert.Equal(If(Filled, New Object() {Db.Scalar("Select DISTData From DIST Where DISTKey = 'DISTName'")}, New Object() {}), Fields.SelectMany(Function(f) f.CurrentValues).Select(Function(v) v.Value))
        End Using
    End Sub

    ''' <summary>
    ''' The preview is shown modally. The callback given to Dialogs reads the window title and every
    ''' ListView row of the print control, then closes the form so that the Run click can return.
    ''' </summary>
    <Fact>
    Public Sub RunsADesignedReportInThePreviewFilledByItsQuery()
        NewStaff("rr3")
        Grant("rr3", NewReport("RR3 Designed", "A", Layout))
        Dim Main As frmMain = Login("rr3")
        Tree(Main).SelectedNode = Tree(Main).Nodes(0)
        Dim Title As String = "", Rows As New List(Of String)
        Using New Dialogs(New Action(Of Form)(Sub(Preview)
                                                  Title = Preview.Text
                                                  For Each Item As ListViewItem In CType(CType(Preview, frmPreview).PrintControl1.Controls(0), ListView).Items
                                                      Rows.Add(String.Join(" ", Item.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text)))
                                                  Next
                                                  Preview.Close()
                                              End Sub))
            Main.btnRun.PerformClick()
        End Using
        Assert.Equal("RR3 Designed", Title)
        ' The first row is the ReportHeader label; the detail rows join the two query fields with
        ' a space.
        Assert.Equal("Staff names", Rows(0))
        Assert.Contains("rr3 Last rr3", Rows)
    End Sub

    ''' <summary>
    ''' The file extension picks the stored format: rpt gives C, repx gives A and rept gives T. Each
    ''' case uses its own staff ID and report name, so the three uploads never collide in RPTH or
    ''' SECR.
    ''' </summary>
    <Theory>
    <InlineData("rpt", "C")>
    <InlineData("repx", "A")>
    <InlineData("rept", "T")>
    Public Sub UploadsAFileInTheFormatOfItsExtensionForTheUploader(ByVal Extension As String, ByVal Format As String)
        Dim StaffID As String = "rr4" & Format, Name As String = "RR4 Upload " & Format
        NewStaff(StaffID)
        Dim FileName As String = Path.Combine(Folder, "upload." & Extension)
        File.WriteAllText(FileName, Layout)
        Dim Main As frmMain = Login(StaffID)
        Main.btnUpload.PerformClick()
        Dim Upload As frmUpload = Reports.My.MyProject.Forms.frmUpload
        Upload.txtReportName.Text = Name
        Using New Dialogs(Dialogs.PickFile(FileName))
            Upload.btnBrowse.PerformClick()
        End Using
        Assert.Equal(FileName, Upload.lblTemplateFileName.Text)
        Using New Dialogs("OK")
            Upload.btnUpload.PerformClick()
        End Using
        ' The row is found by name and uploader, which shows that the upload records the logged-in
        ' staff member as RPTHUploadedBy.
        Dim Number As Integer = CInt(Db.Scalar("Select RPTHNumber From RPTH Where RPTHName = @p0 And RPTHUploadedBy = @p1", Name, StaffID))
        Assert.Equal(Format, Db.Scalar("Select RPTHFormat From RPTH Where RPTHNumber = @p0", Number))
        If Format = "C" Then
            Assert.Equal(File.ReadAllBytes(FileName), Db.Scalar("Select RPTHReportFile From RPTH Where RPTHNumber = @p0", Number))
        Else
            Assert.Equal(Layout, Db.Scalar("Select RPTHReportLayout From RPTH Where RPTHNumber = @p0", Number))
        End If
        ' The template is closed again once read.
        File.Open(FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()
        ' The uploader is granted the new report at once, and the tree lists it afterwards unless
        ' its format is T, matching the listing rules.
        Assert.Equal(1, Db.Scalar("Select Count(*) From SECR Where SECRStaffID = @p0 And SECRReportNumber = @p1", StaffID, Number))
        Assert.Equal(Format <> "T", Tree(Main).Nodes.Cast(Of TreeNode)().Any(Function(n) n.Text = Name & " (" & Number & ")"))
    End Sub

    ''' <summary>
    ''' The report name box swallows an apostrophe key, and each upload click refuses one problem
    ''' with its own message: an empty name, a name containing "/", then a missing file. A file with
    ''' an unknown extension is refused on browse, and an empty .rpt is accepted on browse but
    ''' refused on upload.
    ''' </summary>
    <Fact>
    Public Sub UploadRefusesBadNamesAndMissingUnknownOrEmptyFiles()
        NewStaff("rr5")
        Dim Main As frmMain = Login("rr5")
        Main.btnUpload.PerformClick()
        Dim Upload As frmUpload = Reports.My.MyProject.Forms.frmUpload
        Dim Apostrophe As New KeyPressEventArgs("'"c)
        ' OnKeyPress is protected, so it is called through reflection to raise KeyPress on the
        ' text box as typing would.
        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Upload.txtReportName, {Apostrophe})
        Assert.True(Apostrophe.Handled)
        Using Answers As New Dialogs("OK", "OK", "OK")
            Upload.btnUpload.PerformClick()
            Upload.txtReportName.Text = "RR5 A/B"
            Upload.btnUpload.PerformClick()
            Upload.txtReportName.Text = "RR5 Refused"
            Upload.btnUpload.PerformClick()
            Assert.Equal(3, Answers.Shown.Count)
            Assert.Contains("The report name is required.", Answers.Shown(0))
            Assert.Contains("may not contain special", Answers.Shown(1))
            Assert.Contains("A file name is required.", Answers.Shown(2))
        End Using
        Dim Unknown As String = Path.Combine(Folder, "notes.txt"), Empty As String = Path.Combine(Folder, "empty.rpt")
        File.WriteAllText(Unknown, "notes")
        File.WriteAllText(Empty, "")
        Using After As New Dialogs(Dialogs.PickFile(Unknown), "OK")
            Upload.btnBrowse.PerformClick()
            Assert.Contains("The select file does not contain a recognized report format.", After.Text)
        End Using
        ' After the refused file, the label reads "(none selected)" again, so nothing is kept from
        ' the failed browse.
        Assert.Equal("(none selected)", Upload.lblTemplateFileName.Text)
        Using New Dialogs(Dialogs.PickFile(Empty))
            Upload.btnBrowse.PerformClick()
        End Using
        Using Answers As New Dialogs("OK")
            Upload.btnUpload.PerformClick()
            Assert.Contains("The report file is corrupted or invalid.", Answers.Text)
        End Using
        ' Opening with FileShare.None throws if the form still holds the empty file open after the
        ' failed upload.
        File.Open(Empty, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()
        Assert.Equal(0, Db.Scalar("Select Count(*) From RPTH Where RPTHUploadedBy = 'rr5'"))
    End Sub

    ''' <summary>
    ''' The content ends in "é" so the download must keep UTF-8. The Crystal bytes are written as
    ''' stored and the layout text is written as UTF-8, so both give the same bytes.
    ''' </summary>
    <Theory>
    <InlineData("C", "rpt")>
    <InlineData("A", "repx")>
    Public Sub DownloadsTheTemplateAsBytesOrLayoutText(ByVal Format As String, ByVal Extension As String)
        NewStaff("rr6" & Format)
        Grant("rr6" & Format, NewReport("RR6 Download " & Format, Format, Layout & "é"))
        Dim Main As frmMain = Login("rr6" & Format)
        Tree(Main).SelectedNode = Tree(Main).Nodes(0)
        Dim Target As String = Path.Combine(Folder, "download." & Extension)
        Using New Dialogs(Dialogs.PickFile(Target))
            Main.btnDownload.PerformClick()
        End Using
        Assert.Equal(Encoding.UTF8.GetBytes(Layout & "é"), File.ReadAllBytes(Target))
    End Sub

    ''' <summary>
    ''' The report is uploaded either by the logged-in staff member or by another ID, which is only
    ''' granted access and never inserted as staff. The first click is answered No and must leave
    ''' the access in place.
    ''' </summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub DeletesTheReportForItsUploaderAndOnlyTheAccessForOthers(ByVal ByUploader As Boolean)
        Dim StaffID As String = "rr7" & If(ByUploader, "u", "o"), Other As String = "rr7x" & StaffID
        NewStaff(StaffID)
        Dim Number As Integer = NewReport("RR7 Delete " & StaffID, "C", "Delete", UploadedBy:=If(ByUploader, StaffID, Other))
        Grant(StaffID, Number)
        Grant(Other, Number)
        Dim Main As frmMain = Login(StaffID)
        Tree(Main).SelectedNode = Tree(Main).Nodes(0)
        Using Answers As New Dialogs("No")
            Main.btnDelete.PerformClick()
            Assert.Contains(If(ByUploader, "Are you sure you want to delete the following report:", "Are you sure you want to remove your access to the following report:"), Answers.Text)
        End Using
        Assert.Equal(1, Db.Scalar("Select Count(*) From SECR Where SECRReportNumber = @p0 And SECRStaffID = @p1", Number, StaffID))
        Using New Dialogs("Yes", "OK")
            Main.btnDelete.PerformClick()
        End Using
        ' For the uploader the RPTH row is gone; for anyone else the report stays and only their
        ' own SECR row is removed. In both cases the other ID's SECR row stays, and the tree is
        ' empty afterwards.
        Assert.Equal(If(ByUploader, 0, 1), Db.Scalar("Select Count(*) From RPTH Where RPTHNumber = @p0", Number))
        If Not ByUploader Then Assert.Equal(0, Db.Scalar("Select Count(*) From SECR Where SECRReportNumber = @p0 And SECRStaffID = @p1", Number, StaffID))
        Assert.Equal(1, Db.Scalar("Select Count(*) From SECR Where SECRReportNumber = @p0 And SECRStaffID = @p1", Number, Other))
        Assert.Equal(If(ByUploader, "The selected report was deleted and removed from all security profiles.", "The selected report access was deleted."), Main.lblMessage.Text)
        Assert.Equal(0, Tree(Main).Nodes.Count)
    End Sub

    ''' <summary>
    ''' ContainsSpacesOrSpecialCharacters flags a space only by default. With False, spaces pass,
    ''' but the apostrophe and the backslash are flagged either way.
    ''' </summary>
    <Theory>
    <InlineData("Staff List", True, False)>
    <InlineData("StaffList", False, False)>
    <InlineData("Staff's", True, True)>
    <InlineData("Staff\List", True, True)>
    Public Sub RefusesSpacesOnlyWhenAskedAndSpecialCharactersAlways(ByVal Text As String, ByVal WithSpaces As Boolean, ByVal WithoutSpaces As Boolean)
        Assert.Equal(WithSpaces, Common.ContainsSpacesOrSpecialCharacters(Text))
        Assert.Equal(WithoutSpaces, Common.ContainsSpacesOrSpecialCharacters(Text, False))
    End Sub

    ''' <summary>
    ''' GetAppSetting returns "Key Not Found" for a missing key, and UpdateAppSetting with an
    ''' unknown key does not add it; Finally restores the config that Db wrote.
    ''' </summary>
    <Fact>
    Public Sub ReadsAndWritesTheSettingsOfPdexpressConfig()
        Try
            Assert.Equal("PDExpress", Common.GetAppSetting("SQLDatabaseName"))
            Common.UpdateAppSetting("ODBCDataSourceName", "RR Config")
            Common.UpdateAppSetting("NoSuchKey", "x")
            Assert.Equal("RR Config", Common.GetAppSetting("ODBCDataSourceName"))
            Assert.Equal("Key Not Found", Common.GetAppSetting("NoSuchKey"))
        Finally
            Db.WriteConfig()
        End Try
    End Sub
End Class
