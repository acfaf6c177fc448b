''' <summary>
''' Lets the user enter a customer ID and a license key, checks both, then stores the key in the
''' MPDC table under MPDCKey 'WebLicenseKey' and switches to the main form. On load it reads the
''' same row to show the currently stored key. The load query and the OK handler's insert and update
''' must therefore use the same key name. Cancel ends the whole application.
''' </summary>
Public Class frmLicenseKey
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The customer ID is checked before the key, so a bad ID is reported even when the key is
        ' also bad.
        If IsValidCustomerID(txtCustomerID.Text) = False Then
            Dim x As String
            x = "The Customer ID is invalid."
            MsgBox(x, MsgBoxStyle.Information, "Invalid License Key")
            Exit Sub
        End If

        If IsValidLicenseKey(txtLicenseKey.Text) Then
            ' A key that passes its own check is still rejected unless the customer ID taken from
            ' it matches the typed ID; both are upper-cased first, so 'abc1' and 'ABC1' match.
            If UCase(GetCustomerIDFromLicenseKey(txtLicenseKey.Text)) <> UCase(txtCustomerID.Text) Then
                Dim x As String
                x = "The license key is invalid or expired." & vbCrLf & "Please contact Northwind Software Inc. if you need to obtain a new license key."
                MsgBox(x, MsgBoxStyle.Information, "Invalid License Key")
                Exit Sub
            End If

            ' See if the license key exists in the database already
            Dim iCount As Integer = 0
            Dim dbConn As New SqlClient.SqlConnection
            dbConn.ConnectionString = startup.cnString
            dbConn.Open()
            Dim dbCmd As New SqlClient.SqlCommand

            dbCmd.CommandType = CommandType.Text
            dbCmd.Connection = dbConn
            dbCmd.CommandText = "Select Count(*) From MPDC Where MPDCKey = 'WebLicenseKey'"

            ' The count chooses between insert and update, so the OK button adds a 'WebLicenseKey'
            ' row only when none exists; MPDCSubKey is set to '0' on insert and left as it is on
            ' update.
            iCount = dbCmd.ExecuteScalar
            If iCount = 0 Then
                ' Insert 
                dbCmd.CommandText = "Insert Into MPDC (MPDCKey,MPDCSubKey,MPDCData) Values ('WebLicenseKey','0',@LicenseKey)"
                dbCmd.Parameters.AddWithValue("@LicenseKey", txtLicenseKey.Text)
                dbCmd.ExecuteNonQuery()
            Else
                ' Update
                dbCmd.CommandText = "Update MPDC Set MPDCData = @LicenseKey Where MPDCKey = 'WebLicenseKey'"
                dbCmd.Parameters.AddWithValue("@LicenseKey", txtLicenseKey.Text)
                dbCmd.ExecuteNonQuery()
            End If

            dbConn.Close()

            ' The form is hidden rather than closed before the main form is shown.
            Me.Hide()
            Dim objMain As Windows.Forms.Form
            objMain = frmMain
            objMain.Show()

        Else
            Dim x As String
            x = "The license key is invalid or expired." & vbCrLf & "Please contact Northwind Software Inc. if you need to obtain a new license key."
            MsgBox(x, MsgBoxStyle.Information, "Invalid License Key")
            Exit Sub
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Application.Exit()
    End Sub

    Private Sub frmLicenseKey_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' See if there is a License Key populated
        Dim sRet As String = ""
        sRet = GetValue("Select MPDCData From MPDC Where MPDCKey = 'WebLicenseKey'", startup.cnString)

        ' An empty string from GetValue is shown as '(None)' instead of a blank label.
        If Len(sRet) = 0 Then
            lblCurrentKey.Text = "(None)"
        Else
            lblCurrentKey.Text = sRet
        End If

        txtLicenseKey.Focus()

    End Sub
End Class
