' Asks the user to confirm a delete by typing a customer ID, and passes the answer back by setting
' frmMain.ConfirmationStatus before closing. Confirm becomes available only when the typed ID
' matches exactly one CUSTID entry in the DIST table.
Imports System.Data.SqlClient

Public Class frmDeleteConfirmation

    Private Sub btnConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirm.Click
        ' The answer travels back only through frmMain.ConfirmationStatus, since no DialogResult
        ' is set.
        frmMain.ConfirmationStatus = "CONFIRMED"
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        frmMain.ConfirmationStatus = "CANCELLED"
        Me.Close()
    End Sub

    Private Sub txtCustomerID_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCustomerID.KeyUp
        ' The database is queried only at exactly 7 characters, so 6 or 8 characters disables
        ' Confirm without a lookup.
        If Len(txtCustomerID.Text) = 7 Then
            Dim nCount As Integer = 0

            ' Quotes are doubled before concatenation, and the trailing % makes this a prefix
            ' match. A count of 1 means exactly one stored CUSTID value starts with the typed ID.
            nCount = GetCount("Select count(*) From DIST Where DISTKey = 'CUSTID' AND DISTData like '" & txtCustomerID.Text.Replace("'", "''") & "%'", cnString)
            If nCount = 1 Then
                btnConfirm.Enabled = True
            Else
                btnConfirm.Enabled = False
            End If
        Else
            btnConfirm.Enabled = False
        End If
    End Sub

    Private Sub frmDeleteConfirmation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The dialog is shown again after Close: it starts empty, with Confirm disabled until a fresh ID is typed.
        txtCustomerID.Text = ""
        btnConfirm.Enabled = False
    End Sub
End Class
