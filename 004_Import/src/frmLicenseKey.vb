' Validates a customer ID and license key, then stores the key as the 'WebLicenseKey' row in MPDC
' and hands control to frmMain. On load it shows the currently stored key, and Cancel quits the
' application. Saving needs three checks to pass in order: the ID format, the key format, and a
' case-insensitive match between the ID and the customer ID taken from the key. Any failure shows
' a message and leaves the form open.
Imports System.Data.SqlClient
Public Class frmLicenseKey

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim strMsg As String

        ' The ID format is checked first, so a bad ID stops the save before the key is examined.
        If IsValidCustomerID(txtCustomerID.Text) = False Then
            strMsg = "The Customer ID is invalid."
            MsgBox(strMsg, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "Invalid License Key")
            Return
        End If

        If IsValidLicenseKey(txtLicenseKey.Text) = True Then
            'Check the customer ID and license key
            If UCase(GetCustomerIDFromLicenseKey(txtLicenseKey.Text)) <> UCase(txtCustomerID.Text) Then
                strMsg = "The license key is invalid or expired." & vbNewLine & "Please contact Contoso Systems if you need to obtain a new license key."
                MsgBox(strMsg, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "Invalid License Key")
                Return
            End If

            Dim nCount As Integer = 0
            Dim cnSource As SqlConnection
            Dim cmSource As SqlCommand

            nCount = 0
            cnSource = New SqlConnection
            cnSource.ConnectionString = cnString
            cnSource.Open()

            cmSource = New SqlCommand
            cmSource.CommandType = CommandType.Text
            cmSource.Connection = cnSource

            cmSource.CommandText = "Select Count(*) From MPDC Where MPDCKey = 'WebLicenseKey'"
            nCount = CInt(cmSource.ExecuteScalar)

            ' The count decides between an insert and an update, so this path never adds a second
            ' WebLicenseKey row. A new row always gets MPDCSubKey '0', while an update rewrites
            ' every row with that key.
            If nCount = 0 Then
                cmSource.CommandText = "Insert Into MPDC (MPDCKey,MPDCSubKey,MPDCData) Values ('WebLicenseKey','0',@LicenseKey)"
                ' The key text is passed as a parameter, so quotes in it need no escaping.
                cmSource.Parameters.AddWithValue("@LicenseKey", Me.txtLicenseKey.Text)
                cmSource.ExecuteNonQuery()
            Else
                cmSource.CommandText = "Update MPDC Set MPDCData = @LicenseKey Where MPDCKey = 'WebLicenseKey'"
                cmSource.Parameters.AddWithValue("@LicenseKey", Me.txtLicenseKey.Text)
                cmSource.ExecuteNonQuery()
            End If

            cnSource.Close()

            ' The form is hidden rather than closed before frmMain is shown.
            Me.Hide()
            Dim frm As Form
            frm = frmMain
            frm.Show()
        Else
            strMsg = "The license key is invalid or expired." & vbNewLine & "Please contact Contoso Systems if you need to obtain a new license key."
            MsgBox(strMsg, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "Invalid License Key")
            Return
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Exits the whole application, not just this form.
        Application.Exit()
    End Sub

    Private Sub frmLicenseKey_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strKey As String

        strKey = GetValue("Select MPDCData From MPDC Where MPDCKey = 'WebLicenseKey'", cnString)
        ' Len of Nothing is 0 in VB, so both a missing row and an empty value display "(None)".
        If Len(strKey) = 0 Then
            Me.lblCurrentKey.Text = "(None)"
        Else
            Me.lblCurrentKey.Text = strKey
        End If

        Me.txtLicenseKey.Focus()
    End Sub
End Class
