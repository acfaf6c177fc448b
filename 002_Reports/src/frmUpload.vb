' Lets the user pick a report template file, classifies it by its extension, and stores it as a
' new RPTH row, then adds a SECR row linking the uploading staff member to that report. The Browse
' handler sets the form-level ReportType and puts the chosen path in lblTemplateFileName. The
' Upload handler reads both, so Browse must succeed first. Crystal-style ("C") files are read as
' bytes, while "A" and "T" files are read as text. After the insert, the new report number is
' looked up by uploader and date, the SECR row is written, the form is disposed and the main
' form's report list is reloaded.
Imports System.IO
Imports System.Data.SqlClient

Public Class frmUpload
    ''' <summary>
    ''' One-letter format code ("C", "A" or "T") chosen from the file extension in btnBrowse_Click.
    ''' btnUpload_Click branches on it both to build the SQL and to type the file parameter. It
    ''' stays empty until a recognized file has been chosen.
    ''' </summary>
    Dim ReportType As String = String.Empty
    Dim ReportFileExtension As String = String.Empty

    Private Sub frmUpload_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        txtReportName.Select()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Dispose()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim OpenFileName As String

        Dim lRet As Integer

        dlgOpen.FileName = ""
        dlgOpen.Title = "Upload Report Template"

        lRet = dlgOpen.ShowDialog

        If lRet = DialogResult.Cancel Then
            Exit Sub
        Else
            OpenFileName = dlgOpen.FileName
        End If

        If Len(OpenFileName) = 0 Then
            Exit Sub
        End If

        ' Takes the text after the last dot, up to 99 characters. For example, "D:\r\sales.rpt"
        ' gives "rpt". With no dot, InStrRev returns 0, so the whole path becomes the extension
        ' and falls to Case Else.
        ReportFileExtension = Mid(OpenFileName, InStrRev(OpenFileName, ".") + 1, 99)

        ' UCase makes the match case-insensitive, so "Sales.Rpt" also maps to "C".
        Select Case UCase(ReportFileExtension)
            Case "RPT"
                ReportType = "C"
            Case "REPX"
                ReportType = "A"
            Case "REPT"
                ReportType = "T"
            Case Else
                ' Returns before the label is updated, so the previously shown file and ReportType
                ' stay as they were.
                MsgBox("The select file does not contain a recognized report format.", vbExclamation, "Unrecognized Report Format")
                Exit Sub
        End Select

        lblTemplateFileName.Text = OpenFileName
        ' Upload is enabled here only when a report name has already been typed.
        If Len(txtReportName.Text) > 0 Then
            btnUpload.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Discards a typed apostrophe keystroke before it reaches the text box.
    ''' </summary>
    Private Sub txtReportName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtReportName.KeyPress
        'Prevent Apostrophes to be included in File Name
        If InStr(CStr(e.KeyChar), "'") > 0 Then e.Handled = True
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Dim TemplateFile As Object = New Object
        Dim strSQL As String = ""
        Dim NewRPTHNumber As Integer
        Dim TemplateFileReader As TextReader
        Dim FileReader As BinaryReader
        Dim fsTemplate As FileStream

        If Len(txtReportName.Text) = 0 Then
            MsgBox("The report name is required.", vbExclamation, "Report File Name Required")
            Exit Sub
        End If

        If ContainsSpacesOrSpecialCharacters(txtReportName.Text, False) = True Then
            MsgBox("The report name may not contain special charaacters.", vbExclamation, "Invalid Report Name")
            Exit Sub
        End If

        ' This placeholder text in the label means no file has been chosen through Browse yet.
        If lblTemplateFileName.Text = "(none selected)" Then
            MsgBox("A file name is required.", vbExclamation, "Template File Name Required")
            Exit Sub
        End If

        Select Case ReportType
            Case "C"
                'Open Template File
                fsTemplate = New FileStream(lblTemplateFileName.Text, FileMode.Open)
                FileReader = New BinaryReader(fsTemplate)

                ' An empty file is rejected, and the reader is closed first so the file is
                ' released before returning.
                If fsTemplate.Length = 0 Then
                    FileReader.Close()
                    MsgBox("The report file is corrupted or invalid.", vbExclamation, "Unrecognizable Report File")
                    Exit Sub
                End If

                'Set Up Data for Insert On SQL Server
                TemplateFile = FileReader.ReadBytes(fsTemplate.Length)
                FileReader.Close()

                strSQL = "Insert Into RPTH (" &
                                "RPTHName," &
                                "RPTHDateUploaded," &
                                "RPTHFileSize," &
                                "RPTHReportFile," &
                                "RPTHFormat," &
                                "RPTHUploadedBy" &
                            ") Values (" &
                                "@RPTNAME," &
                                "@RPTHDATE," &
                                "@RPTHSIZE," &
                                "@RPTHFILE," &
                                "'C'," &
                                "@RPTHUSER)"
            ' Both "A" and "T" templates are read whole as a string and stored in
            ' RPTHReportLayout, whereas "C" bytes go to RPTHReportFile.
            Case "A", "T"

                'Open Template File
                TemplateFileReader = New StreamReader(lblTemplateFileName.Text)

                'Set Up Data for Insert On SQL Server
                TemplateFile = TemplateFileReader.ReadToEnd
                TemplateFileReader.Close()

                If Len(TemplateFile) = 0 Then
                    MsgBox("The report file is corrupted or invalid.", vbExclamation, "Unrecognizable Report File")
                    Exit Sub
                End If

                ' ReportType is concatenated directly into the SQL, and in this branch it can only
                ' be "A" or "T".
                strSQL = "Insert Into RPTH (" &
                                     "RPTHName," &
                                     "RPTHDateUploaded," &
                                     "RPTHFileSize," &
                                     "RPTHReportLayout," &
                                     "RPTHFormat," &
                                     "RPTHUploadedBy" &
                                 ") Values (" &
                                     "@RPTNAME," &
                                     "@RPTHDATE," &
                                     "@RPTHSIZE," &
                                     "@RPTHFILE," &
                                     "'" & ReportType & "'," &
                                     "@RPTHUSER)"
        End Select

        'Open Connection to Insert Record
        Dim cn As New SqlConnection
        cn.ConnectionString = cnString
        cn.Open()
        Dim cmd As New SqlCommand
        cmd.CommandType = CommandType.Text
        cmd.Connection = cn
        cmd.CommandText = strSQL

        Dim par0 As New SqlParameter
        par0.ParameterName = "@RPTNAME"
        par0.SqlDbType = SqlDbType.VarChar
        par0.Value = txtReportName.Text
        cmd.Parameters.Add(par0)

        Dim par1 As New SqlParameter
        par1.ParameterName = "@RPTHDATE"
        par1.SqlDbType = SqlDbType.DateTime
        par1.Value = Now
        cmd.Parameters.Add(par1)

        Dim par2 As New SqlParameter
        par2.ParameterName = "@RPTHSIZE"
        par2.SqlDbType = SqlDbType.Int
        par2.Value = 0
        cmd.Parameters.Add(par2)

        Dim par4 As New SqlParameter
        par4.ParameterName = "@RPTHFILE"
        ' The parameter type follows the content: Image for the byte array read for "C", and Text
        ' for the string read for "A" and "T".
        Select Case ReportType
            Case "C"
                par4.SqlDbType = SqlDbType.Image
            Case "A", "T"
                par4.SqlDbType = SqlDbType.Text
        End Select

        par4.Value = TemplateFile
        cmd.Parameters.Add(par4)

        Dim par5 As New SqlParameter
        par5.ParameterName = "@RPTHUSER"
        par5.SqlDbType = SqlDbType.VarChar
        ' Sends an empty string when LoggedInStaffID is Nothing.
        par5.Value = If(LoggedInStaffID, "")
        cmd.Parameters.Add(par5)

        ' Finally closes the connection even if the insert throws. The exception still propagates,
        ' so the SECR insert and the refresh are skipped.
        Try
            cmd.ExecuteNonQuery()
        Finally
            cmd = Nothing
            cn.Close()
        End Try

        ' Finds the just-inserted row as this user's row with the latest RPTHDateUploaded, which
        ' was set to Now above. Apostrophes are doubled to keep the literal valid SQL.
        NewRPTHNumber = GetValue("Select Top 1 RPTHNumber from RPTH Where RPTHUploadedBy = '" & Replace(LoggedInStaffID, "'", "''") & "' Order By RPTHDateUploaded DESC", cnString)

        ' Links the uploading staff ID to the new report number.
        strSQL = "Insert Into SECR (" &
                              "SECRStaffID," &
                              "SECRReportNumber" &
                          ") Values ('" &
                              Replace(LoggedInStaffID, "'", "''") & "','" &
                              NewRPTHNumber & "')"

        ExecSQLCommand(strSQL, cnString)

        ' The form is disposed before the main list is refreshed, so the new report appears once
        ' LoadReports runs.
        Me.Dispose()


        frmMain.LoadReports()
    End Sub
End Class
