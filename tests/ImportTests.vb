Imports System.IO
Imports System.Reflection
Imports Import

' Import's jobs through its own forms behind the licence check: the database holds an expired key (refused
' by the start) carrying the staff limit, the login opens frmMain. File dialogs get the path typed, then Open/Save.
<Collection("Db")>
Public Class ImportTests

    ''' <summary>
    ''' Instance and non-public binding, so reflection can reach the protected On... methods of
    ''' Control and ToolStripComboBox. Calling those raises the same event a real key press, mouse
    ''' double click or drop-down close would raise, and so runs frmMain's own handlers.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    ' The login and main window of one run; Dispose closes it and removes the licence row.
    Private NotInheritable Class Started
        Implements IDisposable
        ''' <summary>
        ''' The single frmMain left open after the login succeeds; every test drives the program
        ''' through its toolbar and sheets.
        ''' </summary>
        Public ReadOnly Main As frmMain

        ''' <summary>
        ''' The staff limit is written into the licence key as six digits, so it must lie between 0
        ''' and 999999 to keep the key's length; the default leaves room for any number of staff.
        ''' </summary>
        Public Sub New(Optional ByVal StaffLimit As Integer = 999999)
            ' Seeding runs before the program starts, so the value lists from MFLT and UDEF
            ' already exist when choosing a table builds the field dictionary.
            Seed()
            Dim KeyText As String = LicenceTests.ExpiredKeyText
            ' Characters 13 to 18 of the key text are replaced by the formatted limit: a limit of
            ' 42 becomes "000042", and Mid(KeyText, 19) resumes right after it. The result is
            ' encrypted the way the program stores it, under DIST key 'LICENSEKEY'; Dispose
            ' deletes the row so the next run can insert its own limit.
            Db.Scalar("Insert Into DIST (DISTKey, DISTData) Values ('LICENSEKEY', @p0)", Reports.Common.Encrypt(Left(KeyText, 12) & StaffLimit.ToString("000000") & Mid(KeyText, 19)))
            startup.cnString = Db.ConnectionString
            startup.LaunchApp(False)
            ' Single throws when no login window or more than one is open, so a window left by an
            ' earlier run fails the test here rather than later.
            Dim Login As frmLogin = Application.OpenForms.OfType(Of frmLogin)().Single()
            ' The PDExpress staff account and password that the seeded database holds; the delete
            ' tests keep this account.
            Login.txtStaffID.Text = "pdexpress"
            Login.txtPassword.Text = "pdexpress"
            Login.btnLogin.PerformClick()
            ' Found only after the login click returns; Single fails if the login was refused and
            ' frmMain never opened.
            Main = Application.OpenForms.OfType(Of frmMain)().Single()
        End Sub

        ''' <summary>
        ''' Index 0 is the data sheet; the tests find the validation log at 1 and the import log at
        ''' 2.
        ''' </summary>
        Public ReadOnly Property Sheet(Optional ByVal Index As Integer = 0) As FarPoint.Win.Spread.SheetView
            Get
                Return Main.fpsheet.Sheets(Index)
            End Get
        End Property

        ''' <summary>
        ''' Main may already be disposed when a test's own action closed it, as the settings test's
        ''' restart can. The message pump runs before the licence row is deleted, so the closing
        ''' finishes first.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Closing frmMain calls Application.Exit; its quit message is taken here, not by the next dialog.
            If Not Main.IsDisposed Then Main.Close()
            Application.DoEvents()
            Db.Scalar("Delete From DIST Where DISTKey = 'LICENSEKEY'")
        End Sub
    End Class


    ' frmDeleteConfirmation's step: the customer ID typed (its KeyUp raised), then Confirm when it is enabled, else Cancel.
    Private Shared Function TypeCustomerID(ByVal CustomerID As String, ByVal Enabled As List(Of Boolean)) As Action(Of Form)
        ' Setting Text does not raise KeyUp, and the dialog decides whether Confirm is enabled on
        ' KeyUp, so the event is raised by reflection; Keys.D1 stands for any key typed. The
        ' Confirm state is recorded before clicking so the test can check what the dialog decided.
        Return Sub(Dialog As Form)
                   Dim Confirm As frmDeleteConfirmation = CType(Dialog, frmDeleteConfirmation)
                   Confirm.txtCustomerID.Text = CustomerID
                   GetType(Control).GetMethod("OnKeyUp", Flags).Invoke(Confirm.txtCustomerID, {New KeyEventArgs(Keys.D1)})
                   Enabled.Add(Confirm.btnConfirm.Enabled)
                   If Confirm.btnConfirm.Enabled Then Confirm.btnConfirm.PerformClick() Else Confirm.btnCancel.PerformClick()
               End Sub
    End Function

    ' The rows every test may rely on: a building, and value lists from MFLT and UDEF.
    Private Shared Sub Seed()
        ' Each pair is a table with a Where clause and the insert that creates that row. Tests
        ' share one database through the collection fixture, so a row is inserted only while its
        ' count is zero: the first test inserts all five rows, later ones insert none. VALD is
        ' counted by list, so a 'Baker' added by an import still leaves it non-zero.
        For Each Row As String() In {
                New String() {"Building Where BLDGBuildingID = 'IMPB1'", "Insert Into Building (BLDGBuildingID, BLDGName) Values ('IMPB1', 'Import Building')"},
                New String() {"VALH Where VALHListID = 'IMPLN'", "Insert Into VALH (VALHListID, VALHName) Values ('IMPLN', 'Import Last Names')"},
                New String() {"VALD Where VALDListID = 'IMPLN'", "Insert Into VALD (VALDListID, VALDKey) Values ('IMPLN', 'Smith')"},
                New String() {"MFLT Where MFLTFieldName = 'STAFLastName'", "Insert Into MFLT (MFLTFieldName, MFLTValueList) Values ('STAFLastName', 'IMPLN')"},
                New String() {"UDEF Where UDEFFieldName = 'BLDGName'", "Insert Into UDEF (UDEFFieldName, UDEFValueList) Values ('BLDGName', 'IMPBN')"}}
            ' For the first pair the query reads "Select Count(*) From Building Where
            ' BLDGBuildingID = 'IMPB1'"; the insert's result from Scalar is ignored.
            If CInt(Db.Scalar("Select Count(*) From " & Row(0))) = 0 Then Db.Scalar(Row(1))
        Next
    End Sub

    ' The table list's choice: its drop-down closes on it.
    Private Shared Sub ChooseTable(ByVal S As Started, ByVal Table As String)
        ' Setting SelectedItem raises only the selection events; frmMain acts when the drop-down
        ' closes, so OnDropDownClosed is raised next, as a user's pick would.
        S.Main.toolTableList.SelectedItem = Table
        GetType(ToolStripComboBox).GetMethod("OnDropDownClosed", Flags).Invoke(S.Main.toolTableList, {EventArgs.Empty})
    End Sub

    ' The lines ("|" for a tab) with CRLF endings in a new file of the temp folder.
    Private Shared Function DataFile(ByVal Name As String, ByVal ParamArray Lines() As String) As String
        ' A new folder named by a GUID keeps same-named files such as "data.txt" apart between
        ' calls, and Db's Dispose removes it with the rest of DataFolder.
        Dim Folder As String = Path.Combine(Db.DataFolder, "import-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Dim FileName As String = Path.Combine(Folder, Name)
        ' With no lines only the path is returned and no file exists, which the Save test needs as
        ' its target. Lines "a|b" and "c|d" become "a", tab, "b", CRLF, "c", tab, "d", CRLF; every
        ' "|" becomes a tab, so a value can never hold one.
        If Lines.Length > 0 Then File.WriteAllText(FileName, String.Join(vbCrLf, Lines).Replace("|", vbTab) & vbCrLf)
        Return FileName
    End Function

    ' Chooses the table, then Open data file with the lines as its file.
    Private Shared Function Open(ByVal S As Started, ByVal Table As String, ByVal ParamArray Lines() As String) As Dialogs
        ' The table must be chosen first so the loaded columns are matched against that table's
        ' dictionary.
        ChooseTable(S, Table)
        ' The first step types the file name into the file dialog; "OK" answers a message box
        ' should the program show one, and an unused step fails nothing.
        Dim Answers As New Dialogs(Dialogs.PickFile(DataFile("data.txt", Lines)), "OK")
        ' The file dialog and any message are modal and pump messages, so the Dialogs timer
        ' answers them before PerformClick returns.
        S.Main.toolOpen.PerformClick()
        ' Disposing here makes a left-open window or failed step fail at once; the recorded
        ' windows in Text stay readable for callers that check a message, as the Building case
        ' does.
        Answers.Dispose()
        Return Answers
    End Function

    Private Shared Function Field(ByVal Name As String) As DataRow
        ' Single demands exactly one dictionary row for the name, so a missing or doubled field
        ' fails the test.
        Return startup.tblDictionary.Select("FieldName = '" & Name & "'").Single()
    End Function

    ' A double click on a column heading, once the grid shows the sheet.
    Private Shared Sub DoubleClickHeading(ByVal S As Started, ByVal Column As Integer)
        ' ShownGrid pumps messages for 200 ms so the spreadsheet control has built its grid for
        ' the current sheet before it is read.
        Dim Grid As DataGridView = Dialogs.ShownGrid(S.Main.fpsheet)
        ' Row -1 is the column-heading row; the grid's column index is one past the sheet's, so
        ' sheet column 1 is grid column 2.
        Dim Heading As Rectangle = Grid.GetCellDisplayRectangle(Column + 1, -1, False)
        ' Two clicks at a point 5 pixels inside the heading's corner, delivered straight to
        ' OnMouseDoubleClick so the grid's double-click handling runs as for a user.
        GetType(Control).GetMethod("OnMouseDoubleClick", Flags).Invoke(Grid, {New MouseEventArgs(MouseButtons.Left, 2, Heading.X + 5, Heading.Y + 5, 0)})
    End Sub

    Private Shared Function Decrypted(ByVal Column As String, ByVal StaffID As String) As Object
        ' Db.Scalar opens a new connection each call and an opened symmetric key lasts only for
        ' its session, so the key is opened in the same batch as the read. The decrypted bytes are
        ' read as up to 30 characters.
        Return Db.Scalar("OPEN SYMMETRIC KEY PDExpressEncryptionKey DECRYPTION BY CERTIFICATE PDExpressEncryptionCertificate " &
                         "Select CONVERT(VARCHAR(30), DECRYPTBYKEY(" & Column & ")) From Staff Where STAFStaffID = @p0", StaffID)
    End Function

    <Fact>
    Public Sub ChoosingATableBuildsItsDictionaryAndWarnsAtTheStaffLimit()
        ' The limit is set to the current staff count, so choosing Staff must warn about the
        ' licence limit.
        Dim StaffCount As Integer = CInt(Db.Scalar("Select Count(*) From Staff"))
        Using S As New Started(StaffCount)
            Assert.Contains("Staff", S.Main.toolTableList.Items.Cast(Of String)())
            Using Answers As New Dialogs("OK")
                ChooseTable(S, "Staff")
                ' The warning is a message box shown while the table is chosen; the single "OK"
                ' answers it.
                Assert.Contains("exceed the limit allowed by your software license", Answers.Text)
            End Using
            Assert.Equal("Staff Records: " & StaffCount, S.Main.lblStaffCount.Text)
            Dim Building As DataRow = Field("STAFBuildingID")
            ' Values are compared as text, so the flag columns match whatever type the dictionary
            ' stores; STAFBuildingID is expected as a one-part foreign key to
            ' Building.BLDGBuildingID.
            Assert.Equal({"1", "Building", "BLDGBuildingID", "1"}, {Building("IsForeignKey"), Building("ForeignKeyTable"), Building("ForeignKeyField"), Building("ForeignKeyElementCount")}.Select(Function(v) v.ToString()))
            Assert.Equal({"1", "0", "varchar", "30"}, {Field("STAFStaffID")("IsPrimaryKey"), Field("STAFStaffID")("IsIdentity"), Field("STAFStaffID")("DataType"), Field("STAFStaffID")("FieldLength")}.Select(Function(v) v.ToString()))
            Assert.Equal("datetime", Field("STAFHireDate")("DataType"))
            Assert.Equal("IMPLN", Field("STAFLastName")("ValueList"))
            ' These three Staff columns are expected to be left out of the dictionary altogether.
            Assert.Empty(startup.tblDictionary.Select("FieldName In ('STAFPIN_Encrypted', 'STAFIsWebAdmin', 'STAFRequestFormID')"))
            Assert.Equal("STAFStaffID", S.Sheet.Columns(0).Label)
            ' Choosing another table rebuilds the dictionary: BLDGName takes its list from UDEF,
            ' seeded as IMPBN, and the staff count label is hidden.
            ChooseTable(S, "Building")
            Assert.Equal("IMPBN", Field("BLDGName")("ValueList"))
            Assert.False(S.Main.lblStaffCount.Visible)
            ChooseTable(S, "MFLT")
            ' MFLTID is expected to be the identity column of MFLT.
            Assert.Equal(1, CInt(Field("MFLTID")("IsIdentity")))
        End Using
    End Sub

    <Fact>
    Public Sub OpeningADataFileLoadsAndMapsItNewClearsIt()
        Using S As New Started()
            ' The heading holds an unknown column "Extra" and STAFFirstName twice; the second row
            ' has no staff ID, and the third quotes its name.
            Open(S, "Staff", "STAFStaffID|Extra|STAFFirstName|STAFFirstName", "impo1|x|O'Neil|Ann", "|y|Cy|", "impo2||""Bo""|")
            ' Nine cells read row by row show the single quote dropped from O'Neil and the double
            ' quotes dropped from "Bo" while loading.
            Assert.Equal({"impo1", "x", "ONeil", "Ann", "", "y", "Cy", "", "impo2", "", "Bo", ""}, From r In {0, 1, 2} From c In {0, 1, 2, 3} Select S.Sheet.Cells(r, c).Text)
            Assert.Equal(3, S.Sheet.RowCount)
            ' Mapped columns are white and unmapped ones light gray; the second STAFFirstName
            ' stays unmapped because the first took that field.
            Assert.Equal({Color.White, Color.LightGray, Color.White, Color.LightGray}, S.Sheet.Columns.Select(Function(c) c.BackColor))
            Assert.True(S.Main.toolValidate.Enabled AndAlso S.Main.toolSave.Enabled AndAlso Not S.Main.toolImport.Enabled)
            ' New must empty the sheet, clear the table choice and disable Open, Save, Validate
            ' and Delete.
            S.Main.toolNew.PerformClick()
            Assert.Equal("", S.Sheet.Cells(0, 0).Text)
            Assert.Equal(-1, S.Main.toolTableList.SelectedIndex)
            Assert.False(S.Main.toolOpen.Enabled OrElse S.Main.toolSave.Enabled OrElse S.Main.toolValidate.Enabled OrElse S.Main.toolDelete.Enabled)
            ' Building's key field BLDGBuildingID is missing from the heading, so loading ends
            ' with a message listing it and Validate stays disabled.
            Using Answers As Dialogs = Open(S, "Building", "BLDGName|Extra", "Hall|x")
                Assert.Contains("key field(s) are not present in the import data:" & vbNewLine & vbNewLine & "BLDGBuildingID", Answers.Text)
            End Using
            Assert.False(S.Main.toolValidate.Enabled)
        End Using
    End Sub

    <Theory>
    <InlineData("data.csv", "STAFStaffID|STAFFirstName", "impr1|Ann", "The selected file does not have a .txt extension.")>
    <InlineData("data.txt", "STAFStaffID,STAFFirstName", "impr1,Ann", "The data file does not appear to be in tab-delimited format.")>
    Public Sub OpenRefusesFilesThatAreNotTabDelimitedText(ByVal Name As String, ByVal Heading As String, ByVal Row As String, ByVal Message As String)
        ' Each case names a refused file: a .csv extension, or a .txt whose lines use commas; the
        ' refusal is a message answered with "OK" and the sheet stays empty.
        Using S As New Started()
            ChooseTable(S, "Staff")
            Using Answers As New Dialogs(Dialogs.PickFile(DataFile(Name, Heading, Row)), "OK")
                S.Main.toolOpen.PerformClick()
                Assert.Contains(Message, Answers.Text)
            End Using
            Assert.Equal("", S.Sheet.Cells(0, 0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickingAHeadingMapsOrClearsTheColumn()
        Using S As New Started()
            ' "First" matches no field, so sheet column 1 starts unmapped and its heading can be
            ' mapped by hand.
            Open(S, "Staff", "STAFStaffID|First", "impm1|Ann")
            Dim Listed As New List(Of String)
            ' The step on frmMap records the fields offered, picks STAFFirstName and confirms.
            ' STAFStaffID is already mapped to column 0, so it must not be offered.
            Using Answers As New Dialogs(Sub(Dialog As Form)
                                           Dim Map As frmMap = CType(Dialog, frmMap)
                                           Listed.AddRange(Map.cUnmappedFields.Items.Cast(Of String)())
                                           Map.cUnmappedFields.SelectedItem = "STAFFirstName"
                                           Map.btnOK.PerformClick()
                                       End Sub)
                DoubleClickHeading(S, 1)
            End Using
            Assert.Contains("STAFFirstName", Listed)
            Assert.DoesNotContain("STAFStaffID", Listed)
            Assert.Equal("STAFFirstName", S.Sheet.Columns(1).Label)
            Assert.Equal(Color.White, S.Sheet.Columns(1).BackColor)
            ' The dictionary stores the sheet column a field is mapped to, here 1.
            Assert.Equal("1", Field("STAFFirstName")("MappedColumn").ToString())
            ' Choosing Clear on the same dialog unmaps the column, restoring the empty heading and
            ' gray color.
            Using Answers As New Dialogs(Sub(Dialog As Form)
                                           CType(Dialog, frmMap).rbClear.Checked = True
                                           CType(Dialog, frmMap).btnOK.PerformClick()
                                       End Sub)
                DoubleClickHeading(S, 1)
            End Using
            Assert.Equal("", S.Sheet.Columns(1).Label)
            Assert.Equal(Color.LightGray, S.Sheet.Columns(1).BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub ValidateMarksErrorsAndWritesTheValidationLog()
        Using S As New Started()
            ' The second row has a building that does not exist and a February 30 date, so it
            ' carries two errors.
            Open(S, "Staff", "STAFStaffID|STAFBuildingID|STAFHireDate", "impv1|IMPB1|1/2/2020", "impv2|NOPE|2/30/2020")
            S.Main.toolValidate.PerformClick()
            ' Row headers count from 1, and a row with errors gets " (Error)" added: data row
            ' index 1 shows "2 (Error)".
            Assert.Equal({"1", "2 (Error)"}, {0, 1}.Select(Function(r) S.Sheet.RowHeader.Rows(r).Label))
            ' Only the failing cells of row index 1 are colored; the valid staff ID keeps no back
            ' color.
            Assert.Equal({Color.Empty, Color.MistyRose, Color.MistyRose}, {0, 1, 2}.Select(Function(c) S.Sheet.Cells(1, c).BackColor))
            ' A cell note ends with a newline after each message.
            Assert.Equal("[NOPE] is not a valid value in the Building table." & vbNewLine, S.Sheet.Cells(1, 1).Note)
            Dim Log As FarPoint.Win.Spread.SheetView = S.Sheet(1)
            Assert.Equal("Validation Log", Log.SheetName)
            ' The log's second line belongs to data row 2 and STAFHireDate; its first line holds
            ' that row's building error.
            Assert.Equal({"2", "STAFHireDate", "[STAFHireDate] is not recognized as a valid date.", "3"}, {0, 1, 2, 3}.Select(Function(c) Log.Cells(1, c).Text))
            ' Both errors sit in the second row, giving the count of 2; Import is enabled even
            ' with errors, since rows with errors are skipped later.
            Assert.Equal("Validation complete. [2] errors found.", S.Main.sbMessage.Text)
            Assert.True(S.Main.toolImport.Enabled)
        End Using
    End Sub

    ' Each rule on the last cell of one row ("|" is a tab); dates and foreign keys: ValidateMarksErrorsAndWritesTheValidationLog.
    <Theory>
    <InlineData("Staff", "STAFStaffID|STAFSalary", "impt1|", "1 000", False, "[STAFSalary] contains one or more spaces which may not be imported in to a numeric field.")>
    <InlineData("Staff", "STAFStaffID|STAFSalary", "impt1|", "ten", False, "[STAFSalary] is not recognized as a numeric value.")>
    <InlineData("Staff", "STAFStaffID|STAFSalary", "impt1|", "<DELETE>", False, "")>
    <InlineData("Staff", "STAFStaffID|STAFFirstName", "impt1|", "ABCDEFGHIJKLMNOPQRSTUVWXYZABCDEFGHIJKLMNOPQRSTUVWXY", False, "[STAFFirstName] exceeds the maximum length of [50].")>
    <InlineData("Staff", "STAFStaffID|STAFFirstName", "impt1|", "O'Neil", False, "[STAFFirstName] contains a single quotation mark which is not permitted in a text field.")>
    <InlineData("QERY", "QERYName|QERYID|QERYSQLCommand", "impt1||", "it's", False, "[QERYSQLCommand] contains a single quotation mark which is not permitted in a text field.")>
    <InlineData("Staff", "STAFStaffID|STAFPhone", "impt1|", "(555)1234", False, "[STAFPhone] contains spaces or special characters which are not permitted in a Phone Number field.")>
    <InlineData("Staff", "STAFStaffID|STAFPhone", "impt1|", "555-1234", False, "[STAFPhone] contains dashes which are not permitted in a Phone Number field.")>
    <InlineData("Staff", "STAFStaffID|STAFZip", "impt1|", "12 345", False, "[STAFZip] contains spaces or special characters which are not permitted in a Zip Code field.")>
    <InlineData("Staff", "STAFStaffID|STAFZip", "impt1|", "12345-678", False, "[STAFZip] contains dashes which are not permitted in a Zip Code field.")>
    <InlineData("Staff", "STAFStaffID|STAFSSN", "impt1|", "123#45678", False, "[STAFSSN] contains spaces or special characters which are not permitted in a Social Security Number field.")>
    <InlineData("Staff", "STAFStaffID|STAFSSN", "impt1|", "123-45678", False, "[STAFSSN] contains dashes which are not permitted in a Social Security Number field.")>
    <InlineData("Staff", "STAFStaffID", "", "imp/t1", False, "[STAFStaffID] contains spaces or special characters which are not permitted in a key field.")>
    <InlineData("Room", "ROOMFacilityID|ROOMID", "F1|", "Room 1", False, "")>
    <InlineData("Staff", "STAFStaffID", "", "", False, "[STAFStaffID] is required because it is the primary key to this record.")>
    <InlineData("Staff", "STAFStaffID|STAFBuildingID", "impt1|", "", False, "[STAFBuildingID] is required because it is a foreign key to a related record.")>
    <InlineData("MFLT", "MFLTID", "", "", False, "")>
    <InlineData("Staff", "STAFStaffID|STAFLastName", "impt1|", "Jones", False, "[Jones] is not a valid value in the [Import Last Names] Value List.")>
    <InlineData("Staff", "STAFStaffID|STAFLastName", "impt1|", "Jones", True, "[Jones] will be added to the [Import Last Names] Value List during the import.")>
    Public Sub ValidateAppliesEachRule(ByVal Table As String, ByVal Heading As String, ByVal Row As String, ByVal Value As String, ByVal AddToLists As Boolean, ByVal Note As String)
        Using S As New Started()
            ' A leading unmapped "Row" column comes first. With Heading "STAFStaffID|STAFSalary"
            ' and Row "impt1|" the file reads "Row", tab, "STAFStaffID", tab, "STAFSalary" then
            ' "1", tab, "impt1", tab, and the value is typed afterwards into column 2.
            Open(S, Table, "Row|" & Heading, "1|" & Row)
            Dim Last As Integer = S.Sheet.ColumnCount - 1
            ' The tested value goes straight into the sheet, because loading a file drops single
            ' quotes and every "|" in a file line becomes a tab.
            S.Sheet.Cells(0, Last).Text = Value
            S.Main.chkUpdateValuelists.Checked = AddToLists
            S.Main.toolValidate.PerformClick()
            ' TrimEnd removes the newline each note ends with; an empty expectation means the
            ' value passes.
            Assert.Equal(Note, S.Sheet.Cells(0, Last).Note.TrimEnd())
            ' A note about adding a value to a list does not make the row an error, so the header
            ' stays "1"; any other note gives "1 (Error)".
            Assert.Equal(If(Note = "", "1", If(AddToLists, "1", "1 (Error)")), S.Sheet.RowHeader.Rows(0).Label)
            ' A value to be added to its list is marked light cyan.
            If AddToLists Then Assert.Equal(Color.LightCyan, S.Sheet.Cells(0, Last).BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub ImportAddsUpdatesSkipsAndAddsValueListItems()
        Using S As New Started()
            ' An existing staff row lets the import update impu1 instead of adding it.
            Db.Scalar("Insert Into Staff (STAFStaffID, STAFFirstName, STAFLastName, STAFBuildingID) Values ('impu1', 'Old', 'Smith', 'IMPB1')")
            ' Only impi1 is new and valid, so the expected count is one above the count now.
            Dim StaffCount As Integer = CInt(Db.Scalar("Select Count(*) From Staff")) + 1
            ' impe1 names a building that does not exist and is skipped; STAFUpdatedBy is present
            ' but empty, and the import fills it.
            Open(S, "Staff", "STAFStaffID|STAFFirstName|STAFLastName|STAFBuildingID|STAFUpdatedBy", "impi1|Ann|Smith|IMPB1|", "impu1|Bob|Baker|IMPB1|", "impe1|Eve|Smith|NOPE|")
            S.Main.chkUpdate.Checked = True
            ' Baker is not in the seeded IMPLN list, so this option makes the import add it.
            S.Main.chkUpdateValuelists.Checked = True
            S.Main.toolValidate.PerformClick()
            S.Main.toolImport.PerformClick()
            Assert.Equal("Import completed. Records Added: [1], Updated: [1], Skipped: [1], Value List Items added: [1]", S.Main.sbMessage.Text)
            ' The import log on sheet 2 holds one line per data row in order, and skipped rows are
            ' tinted light yellow.
            Assert.Equal({"Added: STAFStaffID = 'impi1'", "Updated: STAFStaffID = 'impu1'", "Skipped: STAFStaffID = 'impe1', Row contains validation errors."}, {0, 1, 2}.Select(Function(r) S.Sheet(2).Cells(r, 0).Text))
            Assert.Equal(Color.LightYellow, S.Sheet(2).Cells(2, 0).BackColor)
            Assert.Equal("PDExpress Import", Db.Scalar("Select STAFUpdatedBy From Staff Where STAFStaffID = 'impi1'"))
            Assert.Equal({"Bob", "Baker"}, {Db.Scalar("Select STAFFirstName From Staff Where STAFStaffID = 'impu1'"), Db.Scalar("Select STAFLastName From Staff Where STAFStaffID = 'impu1'")})
            Assert.Equal(1, Db.Scalar("Select Count(*) From VALD Where VALDListID = 'IMPLN' And VALDKey = 'Baker'"))
            Assert.Equal("Staff Records: " & StaffCount, S.Main.lblStaffCount.Text)
            ' A lost connection ends the import with its message and the Import button back.
            startup.cnString = Db.ConnectionString.Replace("pwd=pdexpress", "pwd=wrong")
            Try
                Using Answers As New Dialogs("OK")
                    S.Main.toolImport.PerformClick()
                    Assert.Contains("Unable to import the data.", Answers.Text)
                End Using
            Finally
                startup.cnString = Db.ConnectionString
            End Try
            ' After the failure the Import button is visible again and the progress bar hidden.
            Assert.True(S.Main.toolImport.Visible AndAlso Not S.Main.sbProgress.Visible)
        End Using
    End Sub

    ' The insert (new row) and the update (existing row): <DELETE> by type, PIN and SSN encrypted.
    <Fact>
    Public Sub InsertAndUpdateWriteDeleteMarkersAndEncryptPINAndSSN()
        Using S As New Started()
            ' impd2 exists with values in every column the import clears, so the update path is
            ' tested beside the insert for impd1.
            Db.Scalar("Insert Into Staff (STAFStaffID, STAFFirstName, STAFBuildingID, STAFHireDate, STAFSalary) Values ('impd2', 'Old', 'IMPB1', '2020-01-02', 5)")
            ' STAFHireDate leads the heading, so columns are matched by heading, not by position.
            Open(S, "Staff", "STAFHireDate|STAFStaffID|STAFFirstName|STAFSalary|STAFBuildingID|STAFPIN|STAFSSN",
                 "<DELETE>|impd1|<DELETE>|<DELETE>|IMPB1|pin1|123456789", "<DELETE>|impd2|<DELETE>|<DELETE>|IMPB1|pin2|987654321")
            S.Main.chkUpdate.Checked = True
            S.Main.toolValidate.PerformClick()
            S.Main.toolImport.PerformClick()
            For Each StaffID As String In {"impd1", "impd2"}
                ' For both rows <DELETE> gives empty text, a null date and 0 for the number;
                ' ToString turns a null into "", so the date is checked again below.
                Assert.Equal({"", "", "0"}, {"STAFFirstName", "STAFHireDate", "STAFSalary"}.Select(Function(c) Db.Scalar("Select " & c & " From Staff Where STAFStaffID = @p0", StaffID).ToString()))
                Assert.IsType(Of DBNull)(Db.Scalar("Select STAFHireDate From Staff Where STAFStaffID = @p0", StaffID))
            Next
            ' PIN and SSN read back through the database key match the imported values for both
            ' rows.
            Assert.Equal({"pin1", "123456789", "pin2", "987654321"}, {Decrypted("STAFPIN_Encrypted", "impd1"), Decrypted("STAFSSN_Encrypted", "impd1"), Decrypted("STAFPIN_Encrypted", "impd2"), Decrypted("STAFSSN_Encrypted", "impd2")})
            ' The plain PIN and SSN columns must not hold the imported values.
            Assert.Equal(0, Db.Scalar("Select Count(*) From Staff Where STAFPIN = 'pin1' Or STAFSSN = '987654321'"))
        End Using
    End Sub

    <Fact>
    Public Sub TheStaffLimitStopsAddingStaff()
        ' A limit one above the current count allows exactly one new staff row.
        Using S As New Started(CInt(Db.Scalar("Select Count(*) From Staff")) + 1)
            Open(S, "Staff", "STAFStaffID|STAFBuildingID", "impl1|IMPB1", "impl2|IMPB1", "impl3|IMPB1")
            S.Main.toolValidate.PerformClick()
            ' Reaching the limit asks whether to stop the import, and "Yes" answers it.
            Using Answers As New Dialogs("Yes")
                S.Main.toolImport.PerformClick()
                Assert.Contains("Do you want to stop the Import?", Answers.Text)
            End Using
            ' impl1 is added; impl2 is the first row refused by the limit, logged at import-log
            ' row 1.
            Assert.Equal("Skipped: STAFStaffID = 'impl2' because the number of staff records allowed by your license was reached.", S.Sheet(2).Cells(1, 0).Text)
            ' The import stops at row index 1, so impl3 is never tried and only one impl row
            ' exists.
            Assert.Equal("Import stopped at row: [1]. Records Added: [1], Updated: [0], Skipped: [1]", S.Main.sbMessage.Text)
            Assert.Equal(1, Db.Scalar("Select Count(*) From Staff Where STAFStaffID Like 'impl%'"))
        End Using
    End Sub

    ' A cleared row and an existing row without "Update data if record exists"; the identity key is left to the table.
    <Fact>
    Public Sub ImportSkipsBlankRowsAndExistingRowsWithoutTheUpdateOption()
        Using S As New Started()
            ' The MFLT row seeded for STAFLastName supplies an existing identity value to import
            ' against.
            Dim ID As Object = Db.Scalar("Select MFLTID From MFLT Where MFLTFieldName = 'STAFLastName'")
            ' Row 0 points at that existing row with another value list, row 1 is cleared below,
            ' and row 2 has no ID so the table assigns one.
            Open(S, "MFLT", "MFLTFieldName|MFLTValueList|MFLTID", "STAFLastName|XX|" & ID, "impblank|XX|", "impnew|IMPLN|")
            ' Clearing the two filled cells of row 1 leaves it entirely blank, since its ID column
            ' was already empty.
            S.Sheet.Cells(1, 0).Text = "" : S.Sheet.Cells(1, 1).Text = ""
            S.Main.toolValidate.PerformClick()
            S.Main.toolImport.PerformClick()
            Assert.Equal({"Skipped: MFLTID = '" & ID.ToString() & "', Record exists in database and [Update data if record exists] option was not selected.",
                          "Skipped: Import row is blank.", "Added: MFLTID = ''"}, {0, 1, 2}.Select(Function(r) S.Sheet(2).Cells(r, 0).Text))
            ' Without the update option the existing row keeps its IMPLN list.
            Assert.Equal("IMPLN", Db.Scalar("Select MFLTValueList From MFLT Where MFLTID = @p0", ID))
            ' The new row got an identity above the seeded one; its log line shows an empty MFLTID
            ' because the sheet held none.
            Assert.Equal(1, Db.Scalar("Select Count(*) From MFLT Where MFLTFieldName = 'impnew' And MFLTID > @p0", ID))
        End Using
    End Sub

    <Fact>
    Public Sub SaveDataWritesTheSheetAsTabDelimitedText()
        Using S As New Started()
            Open(S, "Staff", "STAFStaffID|STAFFirstName", "imps1|Ann", "imps2|")
            ' DataFile with no lines only creates the folder, so neither saved file exists yet.
            Dim Csv As String = DataFile("saved.csv"), Txt As String = DataFile("saved.txt")
            ' A .csv name is refused with a message answered by "OK", and nothing is written.
            Using Answers As New Dialogs(Dialogs.PickFile(Csv), "OK")
                S.Main.toolSave.PerformClick()
                Assert.Contains("The selected file does not have a .txt extension.", Answers.Text)
            End Using
            Assert.False(File.Exists(Csv))
            ' Only the file step is queued: any message after saving a .txt would be left open and
            ' fail the test on Dispose.
            Using Answers As New Dialogs(Dialogs.PickFile(Txt))
                S.Main.toolSave.PerformClick()
            End Using
            ' The file holds the column headings, then one tab-joined line per row, each ended
            ' with CRLF; an empty last cell leaves a trailing tab.
            Assert.Equal("STAFStaffID" & vbTab & "STAFFirstName" & vbCrLf & "imps1" & vbTab & "Ann" & vbCrLf & "imps2" & vbTab & vbCrLf, File.ReadAllText(Txt))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteAllRecordsKeepsThePDExpressAccountAndItsBuilding()
        Using S As New Started()
            ' A second building with a staff row in it gives both tables something to delete.
            Db.Scalar("Insert Into Building (BLDGBuildingID) Values ('IMPB2')")
            Db.Scalar("Insert Into Staff (STAFStaffID, STAFBuildingID) Values ('impx1', 'IMPB2')")
            ' Staff is emptied before Building, and each deletion needs the customer ID typed,
            ' then its success message answered.
            For Each Table As String In {"Staff", "Building"}
                ChooseTable(S, Table)
                Dim Enabled As New List(Of Boolean)
                Using Answers As New Dialogs(TypeCustomerID("C000001", Enabled), "OK")
                    S.Main.toolDelete.PerformClick()
                    Assert.Contains("Records successfully deleted.", Answers.Text)
                End Using
                ' One recorded value per table shows the dialog opened once and enabled Confirm
                ' for the right ID.
                Assert.Equal({True}, Enabled)
            Next
            ' Deleting all records keeps only the pdexpress staff row and its PDX building.
            Assert.Equal(1, Db.Scalar("Select Count(*) From Staff"))
            Assert.Equal("PDX", Db.Scalar("Select STAFBuildingID From Staff Where STAFStaffID = 'pdexpress'"))
            Assert.Equal("PDX", Db.Scalar("Select BLDGBuildingID From Building"))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteIsRefusedWhenThePDExpressAccountHasNoBuilding()
        ' Removing the account's building makes Staff's delete refuse; the finally block restores
        ' PDX, which later tests need.
        Db.Scalar("Update Staff Set STAFBuildingID = NULL Where STAFStaffID = 'pdexpress'")
        Try
            Using S As New Started()
                Db.Scalar("Insert Into Staff (STAFStaffID, STAFBuildingID) Values ('impx2', 'IMPB1')")
                ChooseTable(S, "Staff")
                Using Answers As New Dialogs(TypeCustomerID("C000001", New List(Of Boolean)), "OK")
                    S.Main.toolDelete.PerformClick()
                    ' The refusal shows a message instead of deleting, so impx2 survives.
                    Assert.Contains("Unable to delete all records in the [Staff] table because the PDExpress staff account has been deleted.", Answers.Text)
                End Using
                Assert.Equal(1, Db.Scalar("Select Count(*) From Staff Where STAFStaffID = 'impx2'"))
            End Using
        Finally
            Db.Scalar("Update Staff Set STAFBuildingID = 'PDX' Where STAFStaffID = 'pdexpress'")
        End Try
    End Sub

    ' Confirm is enabled only for the 7 characters of DIST 'CUSTID'; Cancel deletes nothing.
    <Theory>
    <InlineData("C00000")>
    <InlineData("C000002")>
    Public Sub DeleteConfirmationRefusesAnyOtherCustomerID(ByVal CustomerID As String)
        Using S As New Started()
            ' The database is shared across cases, so impc1 is removed before it is inserted
            ' again.
            Db.Scalar("Delete From Staff Where STAFStaffID = 'impc1'")
            Db.Scalar("Insert Into Staff (STAFStaffID, STAFBuildingID) Values ('impc1', 'IMPB1')")
            ChooseTable(S, "Staff")
            Dim Enabled As New List(Of Boolean)
            ' Nothing answers a message here: a Cancel that showed one would leave it open and
            ' fail the test.
            Using Answers As New Dialogs(TypeCustomerID(CustomerID, Enabled))
                S.Main.toolDelete.PerformClick()
            End Using
            Assert.Equal({False}, Enabled)
            ' Cancel sets the form's ConfirmationStatus to "CANCELLED".
            Assert.Equal("CANCELLED", S.Main.ConfirmationStatus)
            Assert.Equal(1, Db.Scalar("Select Count(*) From Staff Where STAFStaffID = 'impc1'"))
        End Using
    End Sub

    ' The same dialog opens again: the right ID typed and cancelled leaves Confirm disabled at the next opening.
    ' "OK" answers the deletion's message, should Confirm be enabled there.
    <Fact>
    Public Sub DeleteConfirmationOpensAgainWithConfirmDisabled()
        Using S As New Started()
            Db.Scalar("Delete From Staff Where STAFStaffID = 'impc1'")
            Db.Scalar("Insert Into Staff (STAFStaffID, STAFBuildingID) Values ('impc1', 'IMPB1')")
            ChooseTable(S, "Staff")
            Dim Enabled As New List(Of Boolean)
            ' The first opening gets the right ID and is cancelled anyway, after recording that
            ' Confirm was enabled.
            Dim TypeAndCancel As Action(Of Form) = Sub(Dialog As Form)
                                                      Dim Confirm As frmDeleteConfirmation = CType(Dialog, frmDeleteConfirmation)
                                                      Confirm.txtCustomerID.Text = "C000001"
                                                      GetType(Control).GetMethod("OnKeyUp", Flags).Invoke(Confirm.txtCustomerID, {New KeyEventArgs(Keys.D1)})
                                                      Enabled.Add(Confirm.btnConfirm.Enabled)
                                                      Confirm.btnCancel.PerformClick()
                                                  End Sub
            ' The second opening types nothing, so its recorded Confirm state shows what the
            ' reopened dialog starts with.
            Dim ConfirmIfEnabled As Action(Of Form) = Sub(Dialog As Form)
                                                         Dim Confirm As frmDeleteConfirmation = CType(Dialog, frmDeleteConfirmation)
                                                         Enabled.Add(Confirm.btnConfirm.Enabled)
                                                         If Confirm.btnConfirm.Enabled Then Confirm.btnConfirm.PerformClick() Else Confirm.btnCancel.PerformClick()
                                                     End Sub
            ' Both Delete clicks run under one Dialogs, whose steps are taken in order by the
            ' windows they meet.
            Using Answers As New Dialogs(TypeAndCancel, ConfirmIfEnabled, "OK")
                S.Main.toolDelete.PerformClick()
                S.Main.toolDelete.PerformClick()
            End Using
            ' Confirm was enabled with the ID typed and disabled on reopening, so both clicks
            ' ended in Cancel and impc1 remains.
            Assert.Equal({True, False}, Enabled)
            Assert.Equal(1, Db.Scalar("Select Count(*) From Staff Where STAFStaffID = 'impc1'"))
        End Using
    End Sub

    ' Settings: its button is hidden in frmMain's design; clicked from code
    <Fact>
    Public Sub SettingsTestsTheConnectionBeforeSavingAndThenRestarts()
        Try
            Using S As New Started()
                S.Main.toolSettings.PerformClick()
                ' PerformClick returns with the settings window still open, so it is found among
                ' the open forms.
                Dim Settings As frmSettings = Application.OpenForms.OfType(Of frmSettings)().Single()
                ' The server shown is the one Db.WriteConfig put in the config.
                Assert.Equal("127.0.0.1," & Db.Port, Settings.txtServer.Text)
                Settings.txtSQLLoginPassword.Text = "wrong"
                ' The connection is tried with the new settings before saving; a wrong password
                ' shows a message and saves nothing.
                Using Answers As New Dialogs("OK")
                    Settings.btnSave.PerformClick()
                    Assert.Contains("Unable to connect to the PDExpress database using these settings.", Answers.Text)
                End Using
                ' Neither the stored password nor the program's connection string changed after
                ' the refused save.
                Assert.Equal("pdexpress", Reports.Common.GetAppSetting("SQLLoginPassword"))
                Assert.Equal(Db.ConnectionString, startup.cnString)
                Settings.txtSQLLoginPassword.Text = "pdexpress"
                Settings.txtServer.Text = "localhost," & Db.Port
                Using Answers As New Dialogs("OK")
                    Settings.btnSave.PerformClick()
                    ' A successful save restarts the program, which goes back through the licence
                    ' check; its message is answered with "OK".
                    Assert.Contains("This software requires a valid software license key.", Answers.Text)
                End Using
                ' The new server name was written to the config before the restart.
                Assert.Equal("localhost," & Db.Port, Reports.Common.GetAppSetting("SQLServerName"))
            End Using
        Finally
            Db.WriteConfig()
        End Try
    End Sub
End Class
