Imports System.IO
Imports System.Reflection
Imports Query
Imports DevExpress.XtraReports.UserDesigner

''' <summary>Query's jobs through its own start, login and forms (behind the licence check), then the rules they rest on.</summary>
<Collection("Db")>
Public Class QueryTests

    ''' <summary>
    ''' Instance members that are not public. The tests reach protected event raisers and private
    ''' fields or properties through reflection with these flags, so that events fire as they would
    ''' from the user's own input.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    ''' <summary>One run: the login as pdexpress and the main window; Dispose closes it.</summary>
    Private NotInheritable Class Started
        Implements IDisposable
        Public ReadOnly Main As frmMain

        ''' <summary>
        ''' Order matters: the data is seeded, then the database, login and three permission
        ''' switches are set, all before LaunchApp. The run then starts with them, and Design:=True
        ''' is what makes btnDesign visible in the designer tests.
        ''' </summary>
        Public Sub New(Optional ByVal Design As Boolean = False, Optional ByVal Pins As Boolean = False, Optional ByVal Ssns As Boolean = False)
            ' Seed returns at once when its rows are already there, so every Started can call it
            ' safely on a shared database.
            Seed()
            startup.cnString = Db.ConnectionString
            startup.SQLLoginID = "pdexpress" : startup.SQLLoginPassword = "pdexpress"
            startup.ReportDesignAllowed = Design : startup.ShowPasswords = Pins : startup.ShowSSNs = Ssns
            startup.LaunchApp(False)
            ' Single throws unless exactly one login form is open. A test that leaves a login or
            ' main window behind would make the next run fail here.
            Dim Login As frmLogin = Application.OpenForms.OfType(Of frmLogin)().Single()
            Login.txtStaffID.Text = "pdexpress"
            Login.txtPassword.Text = "pdexpress"
            Login.btnLogin.PerformClick()
            ' The login must have opened exactly one main window. Dispose relies on this field to
            ' close it.
            Main = Application.OpenForms.OfType(Of frmMain)().Single()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Closing frmMain calls Application.Exit; its quit message is taken here, not by the next dialog.
            If Not Main.IsDisposed Then Main.Close()
            ' DoEvents runs even when the test already closed Main itself, so pending close and
            ' quit messages are always drained before the next test starts.
            Application.DoEvents()
        End Sub
    End Class


    ''' <summary>Two buildings, two staff with PIN and SSN (plain and encrypted), a view and saved queries.</summary>
    Private Shared Sub Seed()
        ' The Db collection shares one database, so the seed runs once. Later tests find qtann and
        ' reuse the same buildings, staff, view and queries.
        If CInt(Db.Scalar("Select Count(*) From Staff Where STAFStaffID = 'qtann'")) > 0 Then Return
        Db.Scalar("Insert Into Building (BLDGBuildingID, BLDGName) Values ('QT1', 'Query North'); Insert Into Building (BLDGBuildingID, BLDGName) Values ('QT2', 'Query South')")
        ' Each array is ID, first name, building, PIN and SSN, bound as @p0 to @p4. @p3 and @p4
        ' each fill both a plain column and its encrypted twin.
        For Each Staff As String() In {New String() {"qtann", "Ann", "QT1", "apin", "111223333"}, New String() {"qtbob", "Bob", "QT2", "bpin", "444556666"}}
            ' The symmetric key is opened in the same batch as the insert because ENCRYPTBYKEY
            ' yields NULL when the key is not open in the session.
            Db.Scalar("OPEN SYMMETRIC KEY PDExpressEncryptionKey DECRYPTION BY CERTIFICATE PDExpressEncryptionCertificate " &
                      "Insert Into Staff (STAFStaffID, STAFFirstName, STAFLastName, STAFBuildingID, STAFPIN, STAFSSN, STAFPIN_Encrypted, STAFSSN_Encrypted) " &
                      "Values (@p0, @p1, 'Query', @p2, @p3, @p4, ENCRYPTBYKEY(KEY_GUID('PDExpressEncryptionKey'), @p3), ENCRYPTBYKEY(KEY_GUID('PDExpressEncryptionKey'), @p4))", Staff)
        Next
        ' <BR> marks where the view's line breaks go, and the quotes inside the definition are
        ' doubled. The filter keeps one Building row (QT1) joined to the one DatabaseVersion row,
        ' which is why the drop test expects "1 records returned".
        Db.Scalar("Insert Into Views (VIEWName, VIEWDefinition) Values ('QT Buildings', 'Select<BR>Building.*, MPDC.*<BR>From Building, MPDC Where BLDGBuildingID = ''QT1'' And MPDCKey = ''DatabaseVersion''')")
        Db.Scalar("Insert Into QERY (QERYName, QERYSQLCommand) Values ('QT saved', 'Select BLDGName From Building Where BLDGBuildingID = ''QT2''')")
        ' An unnamed query whose SQL is 48 characters of prefix, 170 q's and a quote, 219 in all.
        ' Bound as a parameter, its inner quote needs no doubling. Its tree label keeps 147
        ' characters (the prefix plus 99 q's) and adds "...".
        Db.Scalar("Insert Into QERY (QERYName, QERYSQLCommand) Values (NULL, @p0)", "Select BLDGName From Building Where BLDGName = '" & New String("q"c, 170) & "'")
    End Sub

    ''' <summary>
    ''' Setting SelectedTab alone is not enough. The non-public RadItem.PerformClick is invoked so
    ''' that the tab's click handling runs, which is what reloads its list.
    ''' </summary>
    Private Shared Sub ClickTab(ByVal Main As frmMain, ByVal Tab As Telerik.WinControls.UI.TabItem)
        Main.tabstrip.SelectedTab = Tab
        GetType(Telerik.WinControls.RadItem).GetMethod("PerformClick", Flags).Invoke(Tab, Nothing)
    End Sub

    Private Shared Function Labels(ByVal Tree As TreeView) As List(Of String)
        ' Only top-level node texts are read; child nodes are not included.
        Return Tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToList()
    End Function

    ''' <summary>Drops the named node of the tab's tree onto the query box, as dragging it does.</summary>
    Private Shared Sub Drop(ByVal Main As frmMain, ByVal Tab As Telerik.WinControls.UI.TabItem, ByVal Tree As TreeView, ByVal Name As String)
        ClickTab(Main, Tab)
        ' The node is selected before the drop, as a real drag would leave it. First throws if no
        ' node carries that name.
        Tree.SelectedNode = Tree.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = Name)
        Dim Data As New DataObject(DataFormats.Text, Name)
        ' Control.OnDragDrop is called directly with the name as text data and a Move effect,
        ' skipping the mouse-driven drag loop. The coordinates are left at 0.
        GetType(Control).GetMethod("OnDragDrop", Flags).Invoke(Main.txtQuery, {New DragEventArgs(Data, 0, 0, 0, DragDropEffects.Move, DragDropEffects.Move)})
    End Sub

    ''' <summary>
    ''' The query box is filled, then Run is clicked while Dialogs holds the given answers. The
    ''' returned Text is what the tests search for the messages shown during the click.
    ''' </summary>
    Private Shared Function Run(ByVal Main As frmMain, ByVal Sql As String, ByVal ParamArray Answers() As Object) As String
        Main.txtQuery.Text = Sql
        Using S As New Dialogs(Answers)
            Main.btnRun.PerformClick()
            Return S.Text
        End Using
    End Function

    Private Shared Function Cells(ByVal Main As frmMain) As List(Of String)
        Dim Sheet As FarPoint.Win.Spread.SheetView = Main.fpResults.Sheets(0)
        ' Cell texts are flattened row by row. Two rows of three columns give six strings, for
        ' example qtann, Ann Query, 4, qtbob, Bob Query, 4.
        Return Enumerable.Range(0, Sheet.RowCount).SelectMany(Function(r) Enumerable.Range(0, Sheet.ColumnCount).Select(Function(c) Sheet.GetText(r, c))).ToList()
    End Function

    Private Shared Function Headings(ByVal Main As frmMain) As List(Of String)
        Return Main.fpResults.Sheets(0).Columns.Select(Function(c) c.Label).ToList()
    End Function


    Private Shared Function TempFile(ByVal Name As String) As String
        ' The "N" GUID format gives 32 hex digits without hyphens, so each call names a new file.
        ' The given name stays at the end, which keeps the extension that the save test checks.
        Return Path.Combine(Db.DataFolder, "query-" & Guid.NewGuid().ToString("N") & "-" & Name)
    End Function

    ' The report designer, as its user works it.
    Private Shared Sub Toolbar(ByVal Designer As Form, ByVal Caption As String)
        ' "Is GetType(ToolStrip)" matches the exact type only, so derived strips such as menus and
        ' status bars are skipped. The item is then found by its caption.
        Dialogs.AllControls(Designer).OfType(Of ToolStrip)().First(Function(t) t.GetType() Is GetType(ToolStrip)).Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = Caption).PerformClick()
    End Sub

    ''' <summary>Double-clicks the field in the Field List, which puts it in the Detail band.</summary>
    Private Shared Sub AddField(ByVal Designer As Form, ByVal Field As String)
        ' The Field List panel must hold a single TreeView. Its field nodes are looked up two
        ' levels below its first root node.
        Dim List As TreeView = CType(Designer, XRDesignForm).DesignDockManager(DesignDockPanelType.FieldList).Controls.OfType(Of TreeView)().Single()
        Dim Node As TreeNode = List.Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = Field)
        ' The double-click is raised with a click count of 2 and the left button, as the mouse
        ' would raise it.
        GetType(TreeView).GetMethod("OnNodeMouseDoubleClick", Flags).Invoke(List, {New TreeNodeMouseClickEventArgs(Node, MouseButtons.Left, 2, 0, 0)})
    End Sub

    Private Shared Function Fields(ByVal Designer As Form) As String
        ' The first binding's data member is taken from each bound control in band order and
        ' joined with commas, for example "Query.STAFStaffID,Query.Total".
        Return String.Join(",", CType(Designer, XRDesignForm).ActiveDesignPanel.Report.Bands.SelectMany(Function(b) b.Controls).Where(Function(c) c.DataBindings.Count > 0).Select(Function(c) c.DataBindings(0).DataMember))
    End Function

    Private Shared Function Caption(ByVal Designer As Form) As String
        ' The text of the selected tab page in the designer, such as "New Report" or "QT report
        ' (12)".
        Return CType(Designer, XRDesignForm).DesignMdiController.XtraTabbedMdiManager.SelectedPage.Text
    End Function

    Private Shared Function SaveAs(ByVal Name As String) As Action(Of Form)
        Return Sub(F As Form)
                   Dim Save As frmSave = CType(F, frmSave)
                   Save.rbSaveas.Checked = True
                   Save.txtReportName.Text = Name
                   ' Setting Text raises no key event, so a KeyUp is raised on the name box as
                   ' typing would raise it, before Save is clicked.
                   GetType(Control).GetMethod("OnKeyUp", Flags).Invoke(Save.txtReportName, {New KeyEventArgs(Keys.A)})
                   Save.btnSave.PerformClick()
               End Sub
    End Function

    Private Shared Function Choose(ByVal ID As Integer, ByVal Button As String) As Action(Of Form)
        Return Sub(F As Form)
                   Dim List As frmReportList = CType(F, frmReportList)
                   ' Reports are matched on their third cell (index 2), compared as an integer
                   ' with the report number. The row is made current through its first cell.
                   List.grdReports.CurrentCell = List.grdReports.Rows.Cast(Of DataGridViewRow)().First(Function(r) CInt(r.Cells(2).Value) = ID).Cells(0)
                   Dialogs.AllControls(F).OfType(Of Button)().First(Function(b) b.Text = Button).PerformClick()
               End Sub
    End Function

    Private Shared Function EditQuery(ByVal Sql As String, Optional ByVal Seen As List(Of String) = Nothing) As Action(Of Form)
        Return Sub(F As Form)
                   Dim Edit As frmEditQuery = CType(F, frmEditQuery)
                   ' The editor's text is recorded before it is replaced. This shows what the form
                   ' offered: the failing query, or "" when the layout had none.
                   If Seen IsNot Nothing Then Seen.Add(Edit.txtEditQuery.Text)
                   Edit.txtEditQuery.Text = Sql
                   Edit.btnSave.PerformClick()
               End Sub
    End Function

    Private Shared Function AddReport(ByVal Name As String, ByVal Layout As String) As Integer
        ' Format 'A' and a layout string are stored as the designer saves them. The number is read
        ' back as the highest one under that name, so a repeated name yields the newest report.
        Db.Scalar("Insert Into RPTH (RPTHName, RPTHFormat, RPTHDateUploaded, RPTHReportLayout) Values (@p0, 'A', GETDATE(), @p1)", Name, Layout)
        Dim ID As Integer = CInt(Db.Scalar("Select Max(RPTHNumber) From RPTH Where RPTHName = @p0", Name))
        ' pdexpress gets a SECR row for the report, as the designer's own save gives one, which
        ' the design test checks.
        Db.Scalar("Insert Into SECR (SECRStaffID, SECRReportNumber) Values ('pdexpress', @p0)", ID)
        Return ID
    End Function

    Private Shared Function Layout(ByVal ID As Integer) As String
        Return CStr(Db.Scalar("Select RPTHReportLayout From RPTH Where RPTHNumber = @p0", ID))
    End Function

    ''' <summary>
    ''' Layouts keep their query in front of this text, separated by "|". The test layouts are built
    ''' the same way.
    ''' </summary>
    Private Const Marker As String = "/// <XRTypeInfo>"

    <Theory>
    <InlineData(0, "The pdexpress.config settings file is missing or invalid.")>
    <InlineData(1, "Unable to connect to the PDExpress database using the settings in the pdexpress.config")>
    <InlineData(2, "This software requires a valid software license key.")>
    <InlineData(3, "This software requires a valid software license key.")>
    Public Sub StartRefusesAMissingConfigAFailedConnectionAndAMissingOrInvalidLicence(ByVal Fault As Integer, ByVal Message As String)
        Try
            ' Fault 0 deletes the config file, 1 writes a wrong password, 2 changes nothing so no
            ' licence row exists, and 3 stores the expired key from LicenceTests.
            Select Case Fault
                Case 0 : File.Delete(Path.Combine(Application.StartupPath, "pdexpress.config"))
                Case 1 : Common.UpdateAppSetting("SQLLoginPassword", "wrong")
                Case 3 : Db.Scalar("Insert Into DIST (DISTKey, DISTData) Values ('LICENSEKEY', @p0)", Common.Encrypt(LicenceTests.ExpiredKeyText))
            End Select
            Using Answers As New Dialogs("OK")
                startup.RunMain(False)
                Assert.Contains(Message, Answers.Text)
            End Using
            ' Forms closing after the message still have messages pending; they are run before the
            ' check that no login form is visible.
            Application.DoEvents()
            Assert.DoesNotContain(Application.OpenForms.OfType(Of frmLogin)(), Function(f) f.Visible)
        Finally
            ' The cleanup always runs. It removes any licence row and rewrites the config, so a
            ' failed case cannot leave the start broken for later tests.
            Db.Scalar("Delete From DIST Where DISTKey = 'LICENSEKEY'")
            Db.WriteConfig()
        End Try
    End Sub

    <Fact>
    Public Sub LoginChecksTheCleanedIDThenTheEncryptedPINAndOpensTheMainWindow()
        Seed()
        startup.cnString = Db.ConnectionString
        startup.ReportDesignAllowed = False
        startup.LaunchApp(False)
        Dim Login As frmLogin = Application.OpenForms.OfType(Of frmLogin)().Single()
        Login.txtStaffID.Text = "qtannx"
        Login.btnLogin.PerformClick()
        Assert.Equal("Unrecognized ID", Login.lblMessage.Text)
        ' The ID is cleaned before it is checked. With the space, %, ; and ' taken out, "qt
        ' a%n;n'" becomes "qtann", which the box then shows.
        Login.txtStaffID.Text = "qt a%n;n'"
        Login.txtPassword.Text = "apinx"
        Login.btnLogin.PerformClick()
        Assert.Equal("Unrecognized Password", Login.lblMessage.Text)
        Assert.Equal("qtann", Login.txtStaffID.Text)
        ' "apin" is the PIN seeded for qtann, which the seed stores both plain and encrypted.
        Login.txtPassword.Text = "apin"
        Login.btnLogin.PerformClick()
        Dim Main As frmMain = Application.OpenForms.OfType(Of frmMain)().Single()
        Assert.Equal("qtann", startup.LoggedInStaffID)
        ' ReportDesignAllowed was set False before launch, so the design button stays hidden.
        Assert.False(Main.btnDesign.Visible)
        Main.Close()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub ListsViewsTablesAndSavedQueriesAndEachTabReloadsItsList()
        Using S As New Started()
            Assert.Contains("QT Buildings", Labels(S.Main.treeViews))
            ' The view is added after the window opened. It appears only once the tab click
            ' reloads the list.
            Db.Scalar("Insert Into Views (VIEWName, VIEWDefinition) Values ('QT Added', 'Select 1')")
            ClickTab(S.Main, S.Main.tabViews)
            Assert.Contains("QT Added", Labels(S.Main.treeViews))
            ClickTab(S.Main, S.Main.tabTables)
            Assert.Contains("Staff", Labels(S.Main.treeTables))
            Assert.DoesNotContain("QERY", Labels(S.Main.treeTables))
            ' With the frequently-used filter on, QERY is hidden; unchecking the box lists every
            ' table.
            S.Main.chkFrequentlyUsedTables.Checked = False
            Assert.Contains("QERY", Labels(S.Main.treeTables))
            ClickTab(S.Main, S.Main.tabQueries)
            Assert.Contains("QT saved", Labels(S.Main.treeQueries))
            ' An unnamed query is labelled with the first 147 characters of its SQL and "...".
            Assert.Contains("Select BLDGName From Building Where BLDGName = '" & New String("q"c, 99) & "...", Labels(S.Main.treeQueries))
        End Using
    End Sub

    <Fact>
    Public Sub DroppingAViewTableOrSavedQueryWritesItsSQLAndRunsIt()
        Using S As New Started()
            Drop(S.Main, S.Main.tabViews, S.Main.treeViews, "QT Buildings")
            ' Building.* and MPDC.* are expanded into their column lists, and each <BR> becomes
            ' CRLF.
            Assert.Equal("Select" & vbCrLf & "BLDGBuildingID, BLDGName, MPDCKey, MPDCSubKey, MPDCData" & vbCrLf & "From Building, MPDC Where BLDGBuildingID = 'QT1' And MPDCKey = 'DatabaseVersion'", S.Main.txtQuery.Text)
            Assert.Equal({"BLDGBuildingID", "BLDGName", "MPDCKey", "MPDCSubKey", "MPDCData"}, Headings(S.Main))
            Assert.Equal("1 records returned by query.", S.Main.lblMessage.Text)
            ' A view that lists plain columns is run as written.
            Db.Scalar("Insert Into Views (VIEWName, VIEWDefinition) Values ('QT Plain', 'Select<BR>BLDGName<BR>From Building Where BLDGBuildingID = ''QT2''')")
            Drop(S.Main, S.Main.tabViews, S.Main.treeViews, "QT Plain")
            Assert.Equal("Select" & vbCrLf & "BLDGName" & vbCrLf & "From Building Where BLDGBuildingID = 'QT2'", S.Main.txtQuery.Text)
            Assert.Equal({"Query South"}, Cells(S.Main))
            Drop(S.Main, S.Main.tabTables, S.Main.treeTables, "Building")
            ' A table drop writes "Select ", the columns and a trailing space on lines of their
            ' own, then "From" and the table name.
            Assert.Equal("Select " & vbCrLf & "BLDGBuildingID, BLDGName " & vbCrLf & "From Building", S.Main.txtQuery.Text)
            Assert.Contains("Query South", Cells(S.Main))
            Drop(S.Main, S.Main.tabQueries, S.Main.treeQueries, "QT saved")
            Assert.Equal({"Query South"}, Cells(S.Main))
        End Using
    End Sub

    <Fact>
    Public Sub RunShowsSelectResultsConfirmsMassUpdatesAndShowsServerErrors()
        Using S As New Started()
            ' Size is Len('QT1') + 1 = 4 for both staff, and the aliases become the headings.
            Run(S.Main, "Select STAFStaffID, STAFFirstName + ' ' + STAFLastName As FullName, Len(STAFBuildingID) + 1 As Size From Staff Where STAFStaffID Like 'qt%' Order By STAFStaffID")
            Assert.Equal({"STAFStaffID", "FullName", "Size"}, Headings(S.Main))
            Assert.Equal({"qtann", "Ann Query", "4", "qtbob", "Bob Query", "4"}, Cells(S.Main))
            Assert.Equal("2 records returned by query.", S.Main.lblMessage.Text)
            ' A narrower result after a wide one scrolled to its last columns.
            Run(S.Main, "Select * From Staff")
            Dim Grid As DataGridView = Dialogs.ShownGrid(S.Main.fpResults)
            Dim Bar As ScrollBar = CType(GetType(DataGridView).GetProperty("HorizontalScrollBar", Flags).GetValue(Grid), ScrollBar)
            ' Maximum minus LargeChange is the furthest position the thumb can reach. OnScroll is
            ' raised so the grid follows, as after a user scroll.
            Bar.Value = Bar.Maximum - Bar.LargeChange
            GetType(ScrollBar).GetMethod("OnScroll", Flags).Invoke(Bar, {New ScrollEventArgs(ScrollEventType.ThumbPosition, Bar.Value)})
            Run(S.Main, "Select STAFStaffID From Staff")
            Grid = Dialogs.ShownGrid(S.Main.fpResults)
            Grid.Refresh()
            ' After the narrower result replaces the scrolled wide one, its heading must still be
            ' in place.
            Assert.Equal("STAFStaffID", Grid.Columns(1).HeaderText)
            ' An Update is confirmed before it runs. Both answers are OK, and the row really
            ' changes.
            Dim Shown As String = Run(S.Main, "Update Staff Set STAFZip = '97201' Where STAFStaffID = 'qtbob'", "OK", "OK")
            Assert.Contains("Mass Update Confirmation", Shown)
            Assert.Equal("97201", Db.Scalar("Select STAFZip From Staff Where STAFStaffID = 'qtbob'"))
            Shown = Run(S.Main, "Select Nope From Staff", "OK")
            Assert.Contains("Unable to Run Query", Shown)
            Assert.Contains("Nope", Shown)
        End Using
    End Sub

    <Fact>
    Public Sub SaveResultsWritesTheShownRowsWithHeadingsAsTabDelimitedTextOnly()
        Using S As New Started()
            Run(S.Main, "Select BLDGBuildingID, BLDGName From Building Where BLDGBuildingID Like 'QT%' Order By BLDGBuildingID")
            ' The grid's filter on the name column hides Query North.
            Dim Filters As Dictionary(Of Integer, String) = CType(GetType(FarPoint.Win.Spread.SheetRowFilter).GetField("Filters", Flags).GetValue(S.Main.fpResults.Sheets(0).RowFilter), Dictionary(Of Integer, String))
            ' Column index 1 is the name column. Filtering it to "Query South" hides the QT1 row.
            Filters(1) = "Query South"
            ' Only a .txt extension, in any case, is taken.
            Dim FileName As String = TempFile("results.csv")
            Using Answers As New Dialogs(Dialogs.PickFile(FileName), "OK")
                S.Main.btnSaveResults.PerformClick()
                Assert.Contains("The file must have a .txt extension.", Answers.Text)
            End Using
            ' The refused .csv name writes nothing.
            Assert.False(File.Exists(FileName))
            FileName = TempFile("results.TXT")
            Using Answers As New Dialogs(Dialogs.PickFile(FileName))
                S.Main.btnSaveResults.PerformClick()
            End Using
            ' Only the unfiltered row is written, under the tab-separated headings, and every line
            ' ends in CRLF, the last included.
            Assert.Equal("BLDGBuildingID" & vbTab & "BLDGName" & vbCrLf & "QT2" & vbTab & "Query South" & vbCrLf, File.ReadAllText(FileName))
            Assert.Equal("Query results saved to " & FileName & ".", S.Main.lblMessage.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SaveQueryStoresItUnderItsNameAndDeleteAndNewRemoveIt()
        Using S As New Started()
            S.Main.txtQuery.Text = "Select STAFStaffID From Staff"
            Using Answers As New Dialogs("=QT staff IDs")
                S.Main.btnSaveQuery.PerformClick()
            End Using
            Assert.Equal("Select STAFStaffID From Staff", Db.Scalar("Select QERYSQLCommand From QERY Where QERYName = 'QT staff IDs'"))
            ' Saving a query switches to the Queries tab.
            Assert.Same(S.Main.tabQueries, S.Main.tabstrip.SelectedTab)
            S.Main.treeQueries.SelectedNode = S.Main.treeQueries.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "QT staff IDs")
            Assert.True(S.Main.btnDeleteQueries.Visible)
            ' Answering No to the delete question keeps the row; Yes removes it from the table and
            ' from the tree.
            Using Answers As New Dialogs("No")
                S.Main.btnDeleteQueries.PerformClick()
            End Using
            Assert.Equal(1, Db.Scalar("Select Count(*) From QERY Where QERYName = 'QT staff IDs'"))
            Using Answers As New Dialogs("Yes")
                S.Main.btnDeleteQueries.PerformClick()
            End Using
            Assert.Equal(0, Db.Scalar("Select Count(*) From QERY Where QERYName = 'QT staff IDs'"))
            Assert.DoesNotContain("QT staff IDs", Labels(S.Main.treeQueries))
            Run(S.Main, "Select STAFStaffID From Staff")
            ' New clears the text and the results and hides Run and Save Results.
            S.Main.btnNew.PerformClick()
            Assert.Equal("", S.Main.txtQuery.Text)
            Assert.Equal(0, S.Main.fpResults.Sheets(0).RowCount)
            Assert.False(S.Main.btnRun.Visible OrElse S.Main.btnSaveResults.Visible)
        End Using
    End Sub

    ' The designer from the current query; Save as, Save and New.
    <Fact>
    Public Sub DesignerMakesANewReportFromTheTemplateAndSavesItWithItsQuery()
        Using S As New Started(Design:=True)
            Assert.True(S.Main.btnDesign.Visible)
            Const Sql As String = "Select STAFStaffID, STAFLastName From Staff Where STAFStaffID Like 'qt%'"
            ' The designer is opened from this query's results, so its columns are the fields
            ' offered.
            Run(S.Main, Sql)
            Dim Seen As New List(Of String)
            Using Answers As New Dialogs(
                    Sub(F As Form)
                        Seen.Add(Caption(F))
                        AddField(F, "STAFLastName")
                        Toolbar(F, "Save")
                        Seen.Add(Caption(F))
                    End Sub,
                    SaveAs("QT report"),
                    Sub(F As Form)
                        AddField(F, "STAFStaffID")
                        Toolbar(F, "Save")
                    End Sub,
                    "Save",
                    Sub(F As Form)
                        Toolbar(F, "New Report")
                        Seen.Add(Caption(F) & ":" & CType(F, XRDesignForm).DesignMdiController.XtraTabbedMdiManager.Pages.Count)
                        F.Close()
                    End Sub)
                S.Main.btnDesign.PerformClick()
            End Using
            Dim ID As Integer = CInt(Db.Scalar("Select RPTHNumber From RPTH Where RPTHName = 'QT report' And RPTHFormat = 'A'"))
            ' The captions trace the session: "New Report" before saving, "QT report (ID)" after
            ' Save as, then a second page titled "New Report" once New Report is used.
            Assert.Equal({"New Report", "QT report (" & ID & ")", "New Report:2"}, Seen)
            Dim Saved As String = Layout(ID)
            ' The saved layout starts with the query and "|" before the marker. The detail fields
            ' follow in the order they were added.
            Assert.StartsWith(Sql & "|" & Marker, Saved)
            Assert.Contains("Band=Detail" & vbCrLf & "Field=Query.STAFLastName" & vbCrLf & "Field=Query.STAFStaffID" & vbCrLf, Saved)
            Assert.Equal(1, Db.Scalar("Select Count(*) From SECR Where SECRStaffID = 'pdexpress' And SECRReportNumber = @p0", ID))
        End Using
    End Sub

    ' Open (frmReportList and its Delete), fields the query lacks removed, and the question on Close.
    <Fact>
    Public Sub OpenRemovesFieldsTheQueryLacksAndCloseAsksToSaveTheChange()
        Const Sql As String = "Select STAFStaffID, STAFFirstName From Staff Where STAFStaffID Like 'qt%'"
        ' The report binds STAFStaffID, STAFZip, Total and STAFPhone, with Total defined as a
        ' calculated field. The query supplies only STAFStaffID and STAFFirstName.
        Dim ID As Integer = AddReport("QT open", Sql & "|" & Marker & vbCrLf & "Band=Detail" & vbCrLf & "Field=Query.STAFStaffID" & vbCrLf & "Field=Query.STAFZip" & vbCrLf &
                                     "Field=Query.Total" & vbCrLf & "Field=Query.STAFPhone" & vbCrLf & "CalculatedField=Query.Total=STAFStaffID + STAFFirstName" & vbCrLf)
        Dim Gone As Integer = AddReport("QT gone", Sql & "|" & Marker & vbCrLf)
        Using S As New Started(Design:=True)
            Dim Seen As New List(Of String)
            Dim Listed As New List(Of String)
            Using Answers As New Dialogs(
                    Sub(F As Form) Toolbar(F, "Open..."),
                    Choose(Gone, "Delete Selected Report"), "OK",
                    Sub(F As Form)
                        Listed.AddRange(CType(F, frmReportList).grdReports.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)))
                        Choose(ID, "Open")(F)
                    End Sub,
                    "OK",
                    Sub(F As Form)
                        Seen.Add(Caption(F) & ":" & Fields(F))
                        AddField(F, "STAFFirstName")
                        Toolbar(F, "Close Report")
                    End Sub,
                    "Yes", "Save",
                    Sub(F As Form) F.Close())
                S.Main.btnDesign.PerformClick()
                ' STAFZip and STAFPhone are removed, which makes two fields. Total stays because
                ' it is a calculated field.
                Assert.Contains("(2) fields were automatically removed", Answers.Text)
                Assert.Contains(vbCrLf & "Query.STAFZip, Query.STAFPhone", Answers.Text)
                Assert.Contains("The report layout has changed.", Answers.Text)
            End Using
            Assert.Contains("QT open", Listed)
            Assert.DoesNotContain("QT gone", Listed)
            ' Deleting a report removes its RPTH row and its SECR rows, and it drops out of the
            ' list.
            Assert.Equal(0, Db.Scalar("Select Count(*) From RPTH Where RPTHNumber = @p0", Gone))
            Assert.Equal(0, Db.Scalar("Select Count(*) From SECR Where SECRReportNumber = @p0", Gone))
            Assert.Equal({"QT open (" & ID & "):Query.STAFStaffID,Query.Total"}, Seen)
            ' After the save on Close, the added field comes after the kept ones, and the
            ' calculated field is still written last.
            Assert.EndsWith("Field=Query.STAFStaffID" & vbCrLf & "Field=Query.Total" & vbCrLf & "Field=Query.STAFFirstName" & vbCrLf & "CalculatedField=Query.Total=STAFStaffID + STAFFirstName" & vbCrLf, Layout(ID))
        End Using
    End Sub

    ' A failing or missing embedded query offers frmEditQuery, which checks and stores the new one.
    <Fact>
    Public Sub OpenOffersToEditAFailingOrMissingQuery()
        ' One layout holds a query that names a column Staff lacks; the other has nothing before
        ' the marker.
        Dim Broken As Integer = AddReport("QT broken", "Select STAFNope From Staff|" & Marker & vbCrLf & "Band=Detail" & vbCrLf)
        Dim Missing As Integer = AddReport("QT missing", Marker & vbCrLf & "Band=Detail" & vbCrLf)
        Using S As New Started(Design:=True)
            Dim Seen As New List(Of String)
            Using Answers As New Dialogs(
                    Sub(F As Form) Toolbar(F, "Open..."), Choose(Broken, "Open"), "Yes",
                    EditQuery("Update Staff Set STAFZip = ''", Seen), "OK",
                    EditQuery("Select STAFFirstName From Staff"),
                    Sub(F As Form) Toolbar(F, "Open..."), Choose(Missing, "Open"), "Yes",
                    EditQuery("Select STAFLastName From Staff", Seen),
                    Sub(F As Form) F.Close())
                S.Main.btnDesign.PerformClick()
                Assert.Contains("has changed since this report was designed.", Answers.Text)
                ' The edit form first refuses the Update as not a Select. It then stores the
                ' Select that replaces it.
                Assert.Contains("no such column: STAFNope.", Answers.Text)
                Assert.Contains("does not appear to be a SQL Select Query.", Answers.Text)
                Assert.Contains("There is no datasource query", Answers.Text)
            End Using
            Assert.Equal({"Select STAFNope From Staff", ""}, Seen)
            ' Only the query in front of "|" changes; the rest of the layout is kept as it was.
            Assert.Equal("Select STAFFirstName From Staff|" & Marker & vbCrLf & "Band=Detail" & vbCrLf, Layout(Broken))
            Assert.Equal("Select STAFLastName From Staff|" & Marker & vbCrLf & "Band=Detail" & vbCrLf, Layout(Missing))
        End Using
    End Sub

    ' GetQueryType: the first of Select, Update, Delete followed by a space or CRLF, in any case.
    <Theory>
    <InlineData("select" & vbCrLf & "BLDGName From Building Where 1 = 0", "SELECT")>
    <InlineData("Update Building Set BLDGName = (Select BLDGName) Where 1 = 0", "SELECT")>
    <InlineData("UPDATE" & vbCrLf & "Building Set BLDGName = 'x' Where 1 = 0", "UPDATE")>
    <InlineData("delete From QERY Where QERYID = -1", "DELETE")>
    <InlineData("Insert Into QERY (QERYName) Values ('QT insert')", "UNRECOGNIZED")>
    Public Sub RunTreatsEachStatementByItsType(ByVal Sql As String, ByVal Kind As String)
        Using S As New Started()
            ' Cancel answers the mass update confirmation, OK any other message.
            Dim Shown As String = Run(S.Main, Sql, If(Kind = "UNRECOGNIZED", "OK", "Cancel"))
            ' Select is looked for first, so "Update ... (Select BLDGName) ..." counts as a
            ' SELECT. Its "Where 1 = 0" then gives "0 records returned".
            Assert.Equal(Kind = "UPDATE" OrElse Kind = "DELETE", Shown.Contains("Mass Update Confirmation"))
            Assert.Equal(Kind = "UNRECOGNIZED", Shown.Contains("The query completed successfully."))
            Assert.Equal(Kind = "SELECT", S.Main.lblMessage.Text = "0 records returned by query.")
        End Using
        ' The unrecognized Insert did run and added a row, so it is removed here.
        Db.Scalar("Delete From QERY Where QERYName = 'QT insert'")
    End Sub

    <Theory>
    <InlineData(True, False)>
    <InlineData(False, True)>
    Public Sub PinsAndSsnsAreShownOnlyWhenTheSettingsAllowAndEncryptedOnesNever(ByVal Pins As Boolean, ByVal Ssns As Boolean)
        Using S As New Started(Pins:=Pins, Ssns:=Ssns)
            ' Column names match in any case ("stafssn"). Encrypted columns always show
            ' "(Encrypted)".
            Run(S.Main, "Select STAFPIN, stafssn, STAFPIN_Encrypted, STAFSSN_Encrypted From Staff Where STAFStaffID = 'qtann'")
            Assert.Equal({If(Pins, "apin", "(Not Displayed)"), If(Ssns, "111223333", "(Not Displayed)"), "(Encrypted)", "(Encrypted)"}, Cells(S.Main))
        End Using
    End Sub

    <Theory>
    <InlineData("QT Bob's", 0, "Query names may not contain apostrophes.")>
    <InlineData("", 151, "Query names must be less than 150 characters in length.")>
    Public Sub SaveQueryRefusesApostrophesAndNamesOver150Characters(ByVal Name As String, ByVal Length As Integer, ByVal Message As String)
        ' Length 151 builds a name of 151 q's; the apostrophe case uses the name as given.
        If Length > 0 Then Name = New String("q"c, Length)
        Using S As New Started()
            S.Main.txtQuery.Text = "Select 1"
            Using Answers As New Dialogs("=" & Name, "OK")
                S.Main.btnSaveQuery.PerformClick()
                ' The dialog text and the status label are searched together, so the message is
                ' found wherever it was shown.
                Assert.Contains(Message, Answers.Text & S.Main.lblMessage.Text)
            End Using
        End Using
        ' A row is expected only when the message begins "Query successfully". Neither case here
        ' does, so both expect no saved row.
        Assert.Equal(If(Message.StartsWith("Query successfully"), 1, 0), Db.Scalar("Select Count(*) From QERY Where QERYName = @p0", Name))
        Db.Scalar("Delete From QERY Where QERYName = @p0", Name)
    End Sub

    <Fact>
    Public Sub HasValidQueryNeedsSelectTextAndRowsFromTheLastRun()
        Using S As New Started()
            Assert.False(frmMain.HasValidQuery())
            Run(S.Main, "Select BLDGName From Building Where 1 = 0")
            Assert.False(frmMain.HasValidQuery())
            Run(S.Main, "Select BLDGName From Building")
            Assert.True(frmMain.HasValidQuery())
            ' Judged by the last run's rows, not by the text now in the box.
            S.Main.txtQuery.Text = "select nothing"
            Assert.True(frmMain.HasValidQuery())
            S.Main.txtQuery.Text = "Update Building Set BLDGName = BLDGName"
            ' The box's text still matters: with an Update there the result is False, even though
            ' the last run had rows.
            Assert.False(frmMain.HasValidQuery())
        End Using
    End Sub

    <Fact>
    Public Sub LayoutsCarryTheirQueryInFrontOfTheMarker()
        Using S As New Started()
            Dim Fresh As String = Marker & vbCrLf & "Band=Detail" & vbCrLf
            ' Any query already in front of the marker is replaced. Nothing leaves just "|", and a
            ' layout without the marker comes back unchanged.
            Assert.Equal("Select a From T|" & Fresh, S.Main.EmbedQueryInLayout(Fresh, "Select a From T"))
            Assert.Equal("Select b From T|" & Fresh, S.Main.EmbedQueryInLayout("Select a From T|" & Fresh, "Select b From T"))
            Assert.Equal("|" & Fresh, S.Main.EmbedQueryInLayout("Select a From T|" & Fresh, Nothing))
            Assert.Equal("no layout", S.Main.EmbedQueryInLayout("no layout", "Select a From T"))
            ' Without "|", the query part is "". Without the marker, an ArgumentException is
            ' thrown.
            Assert.Equal({"", Fresh}, S.Main.ExtractQueryFromLayout(Fresh))
            Assert.Equal({"Select a From T", Fresh}, S.Main.ExtractQueryFromLayout("Select a From T|" & Fresh))
            Assert.ThrowsAny(Of ArgumentException)(Function() S.Main.ExtractQueryFromLayout("no layout"))
        End Using
    End Sub

    <Fact>
    Public Sub ExtractSQLMessageCutsTheServerTextFromAnExceptionDump()
        Dim NL As String = Environment.NewLine
        ' The text after "SqlException: " is kept up to and including its first period. A plain
        ' message passes through unchanged, and a missing period throws ArgumentException.
        Assert.Equal("Invalid column name 'x'.", frmMain.ExtractSQLMessage("System.Data.SqlClient.SqlException: Invalid column name 'x'." & NL & "   at Query.frmMain.OpenReport()"))
        Assert.Equal("A plain message", frmMain.ExtractSQLMessage("A plain message"))
        Assert.ThrowsAny(Of ArgumentException)(Function() frmMain.ExtractSQLMessage("System.Data.SqlClient.SqlException: no period" & NL))
        Dim Server As SqlClient.SqlException = Assert.Throws(Of SqlClient.SqlException)(Function() Db.Scalar("Select STAFNope From Staff"))
        Assert.EndsWith("no such column: STAFNope.", frmMain.ExtractSQLMessage(Server.ToString()))
    End Sub

    <Theory>
    <InlineData("Connection=Data Source=(local);uid=pdexpress;", "Connection=Data Source=(local);uid=qtuser;pwd=qt;pw;")>
    <InlineData("Connection=Data Source=(local);UID=pdexpress;", "Connection=Data Source=(local);UID=pdexpress;")>
    Public Sub UpdateConnectionStringPutsInTheCurrentLogin(ByVal Layout As String, ByVal Expected As String)
        startup.SQLLoginID = "qtuser" : startup.SQLLoginPassword = "qt;pw"
        ' Only the lowercase "uid=pdexpress;" is replaced, with the current login and its password
        ' inserted as they are, even with a ";" inside. "UID=" is left as it was.
        Assert.Equal(Expected, frmMain.UpdateConnectionString(Layout))
    End Sub
End Class
