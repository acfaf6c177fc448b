''' <summary>
''' Records the user's save choice in frmMain.SaveType as "SAVE", "SAVEAS" or "CANCEL", and for a
''' save-as also stores the new name in frmMain.ReportName, then closes. On load, plain save is
''' disabled when the report is still named "New Report", so save-as is the only option. The radio
''' and key handlers keep Save enabled only when save-as has a non-empty name.
''' </summary>
Public Class frmSave

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        frmMain.SaveType = "CANCEL"
        Me.Close()
    End Sub

    Private Sub rbSaveas_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSaveas.CheckedChanged
        If rbSaveas.Checked Then
            txtReportName.Enabled = True
            txtReportName.Focus()
            ' Save stays disabled until txtReportName_KeyUp sees at least one character.
            btnSave.Enabled = False
        Else
            txtReportName.Enabled = False
            btnSave.Enabled = True
        End If
    End Sub

    Private Sub txtReportName_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtReportName.KeyUp
        ' Len of an empty box is 0, so clearing the name disables Save again.
        If Len(txtReportName.Text) > 0 Then
            btnSave.Enabled = True
        Else
            btnSave.Enabled = False
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If rbSave.Checked Then
            frmMain.SaveType = "SAVE"
        Else
            frmMain.SaveType = "SAVEAS"
            ' Apostrophes are stripped before the name is handed to frmMain.
            frmMain.ReportName = Common.RemoveApostrophes(txtReportName.Text)
        End If

        Me.Close()
    End Sub

    Private Sub frmSave_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If frmMain.ReportName = "New Report" Then
            rbSave.Enabled = False
            ' Checking save-as fires rbSaveas_CheckedChanged, which enables the name box and
            ' disables Save until a name is typed.
            rbSaveas.Checked = True
            txtReportName.Focus()
        End If
    End Sub
End Class
