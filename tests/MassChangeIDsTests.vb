Imports MassChangeIDs

<Collection("Db")>
Public Class MassChangeIDsTests

    ' Starts the program as Main does (behind its version check) and returns its main window.
    Private Function StartMain() As frmMain
        startup.RunMain(False)
        Return Application.OpenForms.OfType(Of frmMain)().Single()
    End Function

    Private Sub Change(ByVal Main As frmMain, ByVal OldID As String, ByVal NewID As String, ByVal Dialogs As Dialogs)
        Main.cboIDField.SelectedItem = "Staff.STAFStaffID"
        Main.txtOldID.Text = OldID
        Main.txtNewID.Text = NewID
        Main.btnChange.PerformClick()
    End Sub

    <Fact>
    Public Sub ChangesAnIDInEveryTableThatHoldsIt()
        Db.Scalar("Insert Into Staff (STAFStaffID, STAFBuildingID) Values ('mc1', 'PDX')")
        Db.Scalar("Insert Into SECR (SECRStaffID, SECRReportNumber) Values ('mc1', 1)")
        Dim Main As frmMain = StartMain()
        Assert.Contains("Staff.STAFStaffID", Main.cboIDField.Items.Cast(Of String)())
        Using Answers As New Dialogs("Yes", "OK")
            Change(Main, "mc1", "mc2", Answers)
            Assert.Contains("SECR.SECRStaffID", Answers.Text)
            Assert.Contains("2 rows changed", Answers.Text)
        End Using
        Assert.Equal(1, Db.Scalar("Select Count(*) From Staff Where STAFStaffID = 'mc2'"))
        Assert.Equal(1, Db.Scalar("Select Count(*) From SECR Where SECRStaffID = 'mc2'"))
        Assert.Equal("Total: 2 rows changed", Main.lstResults.Items(Main.lstResults.Items.Count - 1))
        Main.Close()
    End Sub

    <Fact>
    Public Sub RefusesAnEmptyIDAndRollsBackAFailingChange()
        Db.Scalar("Insert Into Staff (STAFStaffID, STAFBuildingID) Values ('mc3', 'PDX')")
        Db.Scalar("Insert Into SECR (SECRStaffID, SECRReportNumber) Values ('mc3', 1)")
        Dim Main As frmMain = StartMain()
        Using Answers As New Dialogs("OK")
            Change(Main, "", "mc4", Answers)
            Assert.Contains("Please enter both the Old ID and the New ID.", Answers.Text)
        End Using
        ' SECR changes first, then Staff fails on its key: the SECR change must be undone.
        Using Answers As New Dialogs("Yes", "OK")
            Change(Main, "mc3", "pdexpress", Answers)
            Assert.Contains("No IDs were changed.", Answers.Text)
        End Using
        Assert.Equal(1, Db.Scalar("Select Count(*) From SECR Where SECRStaffID = 'mc3'"))
        Main.Close()
    End Sub
End Class
