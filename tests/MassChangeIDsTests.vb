Imports MassChangeIDs

<Collection("Db")>
Public Class MassChangeIDsTests

    ' Starts the program as Main does (behind its version check) and returns its main window.
    Private Function StartMain() As frmMain
        startup.RunMain(False)
        Return Application.OpenForms.OfType(Of frmMain)().Single()
    End Function

    ' Closing the main window ends the program (Application.Exit); its quit message is taken here.
    Private Sub Close(ByVal Main As frmMain)
        Main.Close()
        Application.DoEvents()
    End Sub

    ' Changes one ID as the user does and returns the fields listed in the confirmation.
    Private Function Change(ByVal Main As frmMain, ByVal IDField As String, ByVal OldID As String, ByVal NewID As String) As String
        Main.cboIDField.SelectedItem = IDField
        Main.txtOldID.Text = OldID
        Main.txtNewID.Text = NewID
        Using Answers As New Dialogs("Yes", "OK")
            Main.btnChange.PerformClick()
            Return Answers.Text
        End Using
    End Function

    Private Function Results(ByVal Main As frmMain) As List(Of String)
        Return Main.lstResults.Items.Cast(Of String)().ToList()
    End Function

    <Fact>
    Public Sub ChangesAnIDInEveryTableThatHoldsIt()
        Db.Scalar("Insert Into Building (BLDGBuildingID) Values ('MB1')")
        Db.Scalar("Insert Into Staff (STAFStaffID, STAFBuildingID) Values ('mc1', 'MB1')")
        Db.Scalar("Insert Into Staff (STAFStaffID, STAFBuildingID, STAFUpdatedBy) Values ('mcx', 'PDX', 'mc1')")
        Db.Scalar("Insert Into SECR (SECRStaffID, SECRReportNumber) Values ('mc1', 1)")
        Db.Scalar("Insert Into RPTH (RPTHName, RPTHUploadedBy) Values ('MC report', 'mc1')")
        Db.Scalar("Insert Into VALH (VALHListID) Values ('ML1'); Insert Into VALD (VALDListID, VALDKey) Values ('ML1', 'k')")
        Db.Scalar("Insert Into MFLT (MFLTValueList) Values ('ML1'); Insert Into UDEF (UDEFValueList) Values ('ML1')")
        Dim Main As frmMain = StartMain()
        Assert.Equal({"Building.BLDGBuildingID", "Room.ROOMFacilityID", "SECR.SECRStaffID", "Staff.STAFStaffID", "VALD.VALDListID", "VALH.VALHListID"}, Main.cboIDField.Items.Cast(Of String)())

        Assert.Contains("4 rows changed", Change(Main, "Staff.STAFStaffID", "mc1", "mc2"))
        Assert.Equal({"RPTH.RPTHUploadedBy: 1 rows changed", "SECR.SECRStaffID: 1 rows changed", "Staff.STAFStaffID: 1 rows changed", "Staff.STAFUpdatedBy: 1 rows changed", "Total: 4 rows changed"}, Results(Main))
        Assert.Equal(1, Db.Scalar("Select Count(*) From RPTH Where RPTHUploadedBy = 'mc2'"))
        Assert.Equal(1, Db.Scalar("Select Count(*) From Staff Where STAFUpdatedBy = 'mc2'"))

        ' A building ID that a staff row uses, under its foreign key.
        Assert.Contains("2 rows changed", Change(Main, "Building.BLDGBuildingID", "MB1", "MB2"))
        Assert.Equal("MB2", Db.Scalar("Select STAFBuildingID From Staff Where STAFStaffID = 'mc2'"))
        Assert.Equal(1, Db.Scalar("Select Count(*) From Building Where BLDGBuildingID = 'MB2'"))

        Assert.Contains("4 rows changed", Change(Main, "VALH.VALHListID", "ML1", "ML2"))
        Assert.Equal({"MFLT.MFLTValueList: 1 rows changed", "UDEF.UDEFValueList: 1 rows changed", "VALD.VALDListID: 1 rows changed", "VALH.VALHListID: 1 rows changed", "Total: 4 rows changed"}, Results(Main))
        Close(Main)
    End Sub

    <Fact>
    Public Sub RefusesAnEmptyIDAndRollsBackAFailingChange()
        Db.Scalar("Insert Into Staff (STAFStaffID, STAFBuildingID) Values ('mc3', 'PDX')")
        Db.Scalar("Insert Into SECR (SECRStaffID, SECRReportNumber) Values ('mc3', 1)")
        Dim Main As frmMain = StartMain()
        Using Answers As New Dialogs("OK")
            Main.txtNewID.Text = "mc4"
            Main.btnChange.PerformClick()
            Assert.Contains("Please enter both the Old ID and the New ID.", Answers.Text)
        End Using
        ' SECR changes first, then Staff fails on its key: the SECR change must be undone.
        Assert.Contains("No IDs were changed.", Change(Main, "Staff.STAFStaffID", "mc3", "pdexpress"))
        Assert.Equal(1, Db.Scalar("Select Count(*) From SECR Where SECRStaffID = 'mc3'"))
        ' A key that no pattern covers, in a table the change leaves on: refused before the commit, and the next change works.
        Db.Scalar("Insert Into Building (BLDGBuildingID) Values ('MB3')")
        Db.Scalar("Create Table [dbo].[VLNK] ([VLNKID] int IDENTITY(1,1) NOT NULL, [VLNKHomeBldg] varchar(20) NULL, Constraint [PK_VLNK] Primary Key ([VLNKID]), Constraint [FK_VLNK_Building] Foreign Key ([VLNKHomeBldg]) References [dbo].[Building] ([BLDGBuildingID]))")
        Try
            Db.Scalar("Insert Into VLNK (VLNKHomeBldg) Values ('MB3')")
            Assert.Contains("No IDs were changed.", Change(Main, "Building.BLDGBuildingID", "MB3", "MB4"))
            Assert.Equal(1, Db.Scalar("Select Count(*) From Building Where BLDGBuildingID = 'MB3'"))
        Finally
            Db.Scalar("Drop Table VLNK")
        End Try
        Assert.Contains("1 rows changed", Change(Main, "Building.BLDGBuildingID", "MB3", "MB4"))
        Close(Main)
    End Sub

    ' Starts as Main does below version 2009: after its message the start opens Settings.
    Private Function StartSettings() As frmSettings
        Db.Scalar("Update DIST Set DISTData = '2008' Where DISTKey = 'VERSION'")
        Try
            Using Answers As New Dialogs("OK")
                startup.RunMain(False)
                Assert.Contains("upgraded to PDExpress 2009 or later", Answers.Text)
            End Using
        Finally
            Db.Scalar("Update DIST Set DISTData = '2011' Where DISTKey = 'VERSION'")
        End Try
        Return Application.OpenForms.OfType(Of frmSettings)().Single()
    End Function

    ' Cancel in Settings ends the program; a right database saved there opens the main window, and closing it ends the program.
    <Fact>
    Public Sub CancelInSettingsOrClosingTheMainWindowAfterSavingEndsTheProgram()
        StartSettings().btnCancel.PerformClick()
        Application.DoEvents()
        Assert.Empty(Application.OpenForms)
        StartSettings().btnSave.PerformClick()
        Close(Application.OpenForms.OfType(Of frmMain)().Single())
        Assert.Empty(Application.OpenForms)
    End Sub
End Class
