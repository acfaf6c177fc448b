' Asks for a customer ID and license key, stores an accepted key in the WebLicenseKey entry of
' MPDC, and then opens frmMain. OK checks the customer ID with IsValidCustomerID and the key with
' IsValidLicenseKey. It also requires the customer ID decoded from the key to equal the typed one,
' ignoring case. The key is inserted if no WebLicenseKey row exists and updated otherwise. On load
' the form shows the currently stored key, and Cancel exits the application.
Imports System.Data.SqlClient
Public Class frmLicenseKey

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If Not IsValidCustomerID(txtCustomerID.Text) Then
            Dim msg As String = "The Customer ID is invalid."
            MsgBox(msg, MsgBoxStyle.Information, "Invalid License Key")
            Exit Sub
        End If

        Dim key As String
        key = txtLicenseKey.Text
        If IsValidLicenseKey(key) Then
            ' Both sides are upper-cased so the comparison ignores case; for example, a typed
            ' "abc12" matches "ABC12" decoded from the key.
            Dim customerID As String = UCase(GetCustomerIDFromLicenseKey(key))
            If customerID <> UCase(txtCustomerID.Text) Then
                Dim msg As String
                msg = "The license key is invalid or expired." & vbNewLine
                msg = msg & "Please contact Contoso Systems Ltd. if you need to obtain a new license key."
                MsgBox(msg, MsgBoxStyle.Information, "Invalid License Key")
                Exit Sub
            End If
            Dim Cmd As SqlCommand
            Dim Cn As SqlConnection
            Dim Count As Integer = 0
            Cn = New SqlConnection
            Cn.ConnectionString = cnString
            Cn.Open()
            Cmd = New SqlCommand
            Cmd.CommandType = CommandType.Text
            Cmd.Connection = Cn
            Cmd.CommandText = "Select Count(*) From MPDC Where MPDCKey = 'WebLicenseKey'"
            ' The count decides whether a new row is inserted or the existing rows are updated.
            Count = CInt(Cmd.ExecuteScalar())
            ' The parameter is added once and used by whichever of the two statements below runs.
            Cmd.Parameters.AddWithValue("@MPDCData", txtLicenseKey.Text)
            If Count = 0 Then
                Cmd.CommandText = "Insert Into MPDC (MPDCKey,MPDCSubKey,MPDCData) Values ('WebLicenseKey','0',@MPDCData)"
                Cmd.ExecuteNonQuery()
            Else
                Cmd.CommandText = "Update MPDC Set MPDCData = @MPDCData Where MPDCKey = 'WebLicenseKey'"
                Cmd.ExecuteNonQuery()
            End If
            Cn.Close()
            Me.Hide()
            Dim f As Form = frmMain
            f.Show()

        Else
            Dim msg As String
            msg = "The license key is invalid or expired." & vbNewLine
            msg = msg & "Please contact Contoso Systems Ltd. if you need to obtain a new license key."
            MsgBox(msg, MsgBoxStyle.Information, "Invalid License Key")
            Exit Sub
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Cancel ends the whole application, not only this form.
        Application.Exit()

    End Sub

    Private Sub frmLicenseKey_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim key As String
        key = Common.GetValue("Select MPDCData From MPDC Where MPDCKey = 'WebLicenseKey'", cnString)
        ' Len returns 0 for both Nothing and an empty string, so either one shows "(None)".
        If Len(key) = 0 Then
            lblCurrentKey.Text = "(None)"
        Else
            lblCurrentKey.Text = key
        End If
        txtLicenseKey.Focus()
    End Sub
End Class
