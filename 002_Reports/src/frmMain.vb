' Lists the reports the signed-in staff member may use and lets them run, download or delete them.
' On load, the temp folder beside the executable is emptied or created, and then LoadReports fills
' the tree from a join of the security and report tables, tagging each node as "number|format".
' Double-click, the Run button and a drop on the viewer all split that tag. Format C templates are
' written from the database to a GUID-named .rpt file in the temp folder, loaded into Crystal,
' pointed at the current database and shown in the embedded viewer. Format A stores the number in
' ReportNumber and then opens the preview dialog.
Imports System.Data.SqlClient
Imports System.Text
Imports System.IO
Imports CrystalDecisions.Shared

Public Class frmMain

#Region "Local Declarations"
  ''' <summary>
  ''' Set by RunARReport just before frmPreview opens, so it holds the number of the last format A
  ''' report run; being public, it can be read from outside this form.
  ''' </summary>
  Public ReportNumber As String = ""
#End Region

#Region "Form Events"

  ''' <summary>
  ''' Exits the whole application rather than only this form, so any settings or upload windows
  ''' opened from here close with it.
  ''' </summary>
  Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    Application.Exit()

  End Sub

  Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    ' Reports are loaded only once the temp folder is usable, because running a Crystal report
    ' writes its template there first. On failure the user sees the exception text from
    ' TempExistsOrCreated and then this message before the exit.
    If TempExistsOrCreated() = True Then
      LoadReports()
    Else
      MsgBox("Unable to create temp folder.", MsgBoxStyle.Exclamation, "Unable to Launch PDExpress Reports")
      Application.Exit()
    End If

  End Sub

#End Region

#Region "TempExistsORCreated"

  ''' <summary>
  ''' Runs at every launch. An existing folder has its files deleted, but not its subfolders, which
  ''' clears templates written by earlier runs. If any delete or the create throws, the result is
  ''' False and the exception text is shown.
  ''' </summary>
  Private Function TempExistsOrCreated() As Boolean

    'Purpose:  Check to see if the TEMP folder exists and create if missing.

    Dim TempSpec As String = ""

    TempSpec = Application.StartupPath + "\temp"

    Try
      If Directory.Exists(TempSpec) = True Then
        TempExistsOrCreated = True
        'Empty temp folder
        Dim fls = IO.Directory.GetFiles(TempSpec)
        For Each fl As String In fls
          Kill(fl)
        Next

      Else
        Directory.CreateDirectory(TempSpec)
        TempExistsOrCreated = True
      End If

    Catch ex As Exception
      TempExistsOrCreated = False
      MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Unable to Run Report")
    End Try

  End Function

#End Region

#Region "Tree View Events"


  ''' <summary>
  ''' Runs the report on the selected node, the same dispatch as the Run button.
  ''' </summary>
  Private Sub treeReports_DoubleClick(sender As Object, e As System.EventArgs) Handles treeReports.DoubleClick

    'Purpose:  Run the report
    Dim ReportNumber As String = ""
    Dim sReportFormat As String = ""

    If treeReports.SelectedNodes.Count = 0 Then Exit Sub

    Dim aryTagValue

    'Load the last selected
    aryTagValue = Split(treeReports.SelectedNode.Tag, "|")
    ' Tags are built in LoadReports as number|format; a node tagged "R100|C" splits into "R100"
    ' and "C".
    ReportNumber = aryTagValue(0)
    sReportFormat = aryTagValue(1)

    'Can't run new reports
    Select Case UCase(sReportFormat)

      ' The format is matched in any case, and a format other than C or A does nothing.
      Case "C"
        RunCRReport(ReportNumber)

      Case "A"
        ' ShowDialog blocks until the preview closes, so the wait cursor covers the whole time the
        ' preview is open.
        Me.Cursor = Cursors.WaitCursor
        RunARReport(ReportNumber)
        Me.Cursor = Cursors.Default

    End Select

  End Sub


  Private Sub treeReports_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles treeReports.DragDrop

  End Sub

  ''' <summary>
  ''' Dragging a tree node shows only a hint about double-click and the Run button.
  ''' </summary>
  Private Sub treeReports_DragStarted(ByVal sender As Object, ByVal e As Telerik.WinControls.UI.RadTreeViewDragEventArgs) Handles treeReports.DragStarted


    MsgBox("To run a report, double click a report name or select a report and click the Run button.", MsgBoxStyle.Information, "New in This Release")

  End Sub

#End Region


#Region "Report Viewer Drag Methods"


  Private Sub treeReports_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeReports.MouseDown


  End Sub

  ''' <summary>
  ''' Dropping on the viewer runs whatever node is selected in the tree; the dropped data itself is
  ''' not read.
  ''' </summary>
  Private Sub crViewer_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles crViewer.DragDrop

    Dim ReportNumber As String = ""
    Dim sReportFormat As String = ""

    If treeReports.SelectedNodes.Count = 0 Then Exit Sub

    Dim aryTagValue

    'Load the last selected
    aryTagValue = Split(treeReports.SelectedNode.Tag, "|")
    ReportNumber = aryTagValue(0)
    sReportFormat = aryTagValue(1)

    'Can't run new reports
    Select Case UCase(sReportFormat)

      Case "C"
        RunCRReport(ReportNumber)

      Case "A"
        RunARReport(ReportNumber)

    End Select

  End Sub

  Private Sub crViewer_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles crViewer.DragEnter

    ' Only text drops are accepted, with the Move effect. Without a non-None Effect, DragDrop
    ' would not be raised on the viewer.
    If e.Data.GetDataPresent(DataFormats.Text) = True Then
      e.Effect = DragDropEffects.Move
    End If

  End Sub

#End Region

#Region "Run AR Report"

  ''' <summary>
  ''' Hides the Crystal viewer, records the number on ReportNumber and shows frmPreview modally, so
  ''' this returns only after the preview closes.
  ''' </summary>
  Private Sub RunARReport(ReportNumber As String)

    'Purpose:  Run the selected repoort

    crViewer.Visible = False
    Me.ReportNumber = ReportNumber

    Dim pfrm As New frmPreview
    pfrm.ShowDialog()

  End Sub

#End Region

#Region "RunCR Report"

  ''' <summary>
  ''' The steps run in a fixed order: confirm the template row, write it to a temp file, load it,
  ''' set the district parameter, point every table at the current database, and only then hand it
  ''' to the viewer.
  ''' </summary>
  Private Sub RunCRReport(ReportNumber As String)

    'Purpose:  Run the selected report

    crViewer.Visible = True

    Dim crConnection As CrystalDecisions.Shared.ConnectionInfo
    Dim crReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
    Dim crTable As CrystalDecisions.CrystalReports.Engine.Table
    Dim crTableLogonInfo As CrystalDecisions.Shared.TableLogOnInfo
    Dim crTables As CrystalDecisions.CrystalReports.Engine.Tables

    Dim iCount As Integer = 0

    ' The row is checked here because DownloadTemplateToTemp reads row 0 without testing for it.
    ' Single quotes are doubled, so a number such as AB'1 stays inside the SQL string literal.
    iCount = GetInteger("Select count(*) From RPTH Where RPTHNumber ='" + Replace(ReportNumber, "'", "''") + "'", cnString)
    If iCount = 0 Then
      MsgBox("Unable to Run Report because the Template is not available.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Unable to Run Report")
      Exit Sub
    End If

    'Temp location
    Dim RPTLocation As String = ""
    ' Returns the full path of a new .rpt file under the temp folder, which Crystal then loads
    ' from disk.
    RPTLocation = DownloadTemplateToTemp(ReportNumber)

    crConnection = New CrystalDecisions.Shared.ConnectionInfo

    crReportDocument = New CrystalDecisions.CrystalReports.Engine.ReportDocument

    'Load report document
    crReportDocument.Load(RPTLocation)

    'Replace the district name
    Call ReplaceDistrictName(crReportDocument)

    'Setup connection to the currently loaded database file (set in login form)..
    With crConnection
      ' Server, database and credentials come from shared values, and the one ConnectionInfo
      ' object is applied to every table in the loop below.
      .ServerName = ODBCDSN
      .DatabaseName = SQLDatabaseName
      .UserID = SQLLoginID
      .Password = SQLLoginPassword
    End With

    'Get tables from report document
    crTables = crReportDocument.Database.Tables


    'Apply connection to each table in the report
    For Each crTable In crTables
      'Get logon info for the table
      crTableLogonInfo = crTable.LogOnInfo
      'Apply current connection info to the logon info
      crTableLogonInfo.ConnectionInfo = crConnection

      'Apply the updated logon info to the table
      crTable.ApplyLogOnInfo(crTableLogonInfo)

    Next

    ' The source is assigned only after each table has the new logon info, so the viewer's first
    ' query runs against the current database rather than the one saved in the template.
    crViewer.ReportSource = crReportDocument
    crViewer.Zoom(1)

  End Sub

  ''' <summary>
  ''' Builds a parameter collection for the viewer holding the district name for any parameter
  ''' called DISTRICTNAME or DISTRICT NAME, matched in any case. A report with no parameters returns
  ''' at once and leaves the viewer's parameter info unchanged.
  ''' </summary>
  Private Sub ReplaceDistrictName(crReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument)

    'Replcae the DISTRICTNAME parameterfield with the current name
    If crReportDocument.ParameterFields.Count = 0 Then Exit Sub

    Dim crParameterFields As New ParameterFields
    Dim crParameterDiscreteValue As New ParameterDiscreteValue
    Dim crParameterField As ParameterField
    Dim x As Integer = 0

    For x = 0 To crReportDocument.ParameterFields.Count - 1
      If UCase(crReportDocument.ParameterFields.Item(x).Name) = "DISTRICTNAME" Or UCase(crReportDocument.ParameterFields.Item(x).Name) = "DISTRICT NAME" Then
        crParameterField = New ParameterField
        crParameterField.Name = crReportDocument.ParameterFields.Item(x).Name
        ' The same discrete value object is reused for every matching field, and the district name
        ' is queried again for each match.
        crParameterDiscreteValue.Value = GetValue("Select DISTData from DIST where DISTKey = 'DISTName'", cnString)
        crParameterField.CurrentValues.Add(crParameterDiscreteValue)
        crParameterFields.Add(crParameterField)
      End If
    Next

    ' The collection goes to the viewer, not to the document, and it is set even when nothing
    ' matched, which leaves the viewer with an empty list.
    crViewer.ParameterFieldInfo = crParameterFields

  End Sub

#End Region

#Region "Temp Report File Functions"

  ''' <summary>
  ''' Reads the RPTHReportFile column of the report's row and writes it to a uniquely named file in
  ''' the temp folder, returning that path.
  ''' </summary>
  Private Function DownloadTemplateToTemp(ReportNumber As String) As String

    'Purpose:  Download the report template to the temp folder so
    '          it can be opended with Crystal

    Dim daReport As SqlDataAdapter
    Dim cnSQL As SqlConnection
    Dim strReportLocation As String
    Dim strReportFile As String
    Dim binWriter As BinaryWriter
    Dim fsDownload As FileStream
    Dim RptRow As DataRow
    Dim rptGuid As Guid
    Dim strSQL As New StringBuilder

    strSQL.Append("Select RPTHReportFile From RPTH ")
    strSQL.Append("Where RPTHNumber = @ReportNumber")

    'Connect
    cnSQL = New SqlConnection
    cnSQL.ConnectionString = cnString
    cnSQL.Open()

    'Get Data
    Dim dt As New DataTable("Reports")

    'Retrieve the report
    daReport = New SqlDataAdapter(strSQL.ToString, cnSQL)
    ' The number is passed as a parameter, so no quote handling is needed here, unlike the
    ' string-built queries elsewhere in this form.
    daReport.SelectCommand.Parameters.AddWithValue("@ReportNumber", ReportNumber)
    ' The connection is closed whether Fill succeeds or throws; the filled DataTable is read
    ' afterwards without it.
    Try
      daReport.Fill(dt)
    Finally
      cnSQL.Close()
    End Try

    'Get the report
    RptRow = dt.Rows(0)

    'Set the file location
    rptGuid = Guid.NewGuid()
    ' A fresh GUID name per run keeps FileMode.CreateNew, which throws if the file exists, from
    ' meeting earlier downloads that stay in the folder until the next launch clears it.
    strReportFile = rptGuid.ToString + ".rpt"
    strReportLocation = Application.StartupPath + "\temp\" + strReportFile

    'Open the file
    fsDownload = New FileStream(strReportLocation, FileMode.CreateNew)
    binWriter = New BinaryWriter(fsDownload)

    'Write the report
    binWriter.Write(RptRow("RPTHReportFile"))
    ' Closing the writer also closes the FileStream, so the file is complete and released before
    ' Crystal loads it.
    binWriter.Close()

    'Return the file name
    DownloadTemplateToTemp = strReportLocation

  End Function

#End Region

#Region "Run and Settings"

  ''' <summary>
  ''' Same dispatch as a double-click on the tree.
  ''' </summary>
  Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click

    'Purpose:  Run the report
    Dim ReportNumber As String = ""
    Dim sReportFormat As String = ""

    If treeReports.SelectedNodes.Count = 0 Then Exit Sub

    Dim aryTagValue

    'Load the last selected
    aryTagValue = Split(treeReports.SelectedNode.Tag, "|")
    ReportNumber = aryTagValue(0)
    sReportFormat = aryTagValue(1)

    'Can't run new reports
    Select Case UCase(sReportFormat)

      Case "C"
        RunCRReport(ReportNumber)

      Case "A"
        Me.Cursor = Cursors.WaitCursor
        RunARReport(ReportNumber)
        Me.Cursor = Cursors.Default

    End Select

  End Sub

  ''' <summary>
  ''' My.Forms returns the form's default instance and shows it modeless, so this window stays
  ''' usable.
  ''' </summary>
  Private Sub btnSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSettings.Click

    Dim frm As Form = My.Forms.frmSettings
    frm.Show()

  End Sub

#End Region

#Region "DeleteReport"

  ''' <summary>
  ''' An uploader deletes the template itself, while anyone else removes only their own access row.
  ''' Either way, the tree is reloaded afterwards.
  ''' </summary>
  Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click

    'Delete selected report
    Dim sReportNumber As String
    Dim YourReport As Boolean

    'Must have report number
    If Me.treeReports.SelectedNodes.Count <> 1 Then Exit Sub

    'Must have report number
    Dim aryTagValue As Object = Split(Me.treeReports.SelectedNode.Tag.ToString, "|")
    ' A UBound below 1 means the tag had no bar, so there is no format part and nothing is done.
    If UBound(aryTagValue) < 1 Then Exit Sub

    'Get report number
    sReportNumber = aryTagValue(0)
    Dim strSQL As String = ""
    Dim strReporter As String = ""

    YourReport = False

    'Were they the uploader
    strReporter = GetValue("Select RPTHUploadedBy From RPTH Where RPTHNumber = '" + Replace(sReportNumber, "'", "''") + "'", cnString)
    ' The uploader is compared with the signed-in staff ID in any case, and the result picks both
    ' the confirmation wording and which table is deleted from.
    If UCase(strReporter) = UCase(LoggedInStaffID) Then
      YourReport = True
    Else
      YourReport = False
    End If

    'Check with them to see if they want to remove
    Dim Message As New StringBuilder
    If YourReport = True Then
      Message.Append("Are you sure you want to delete the following report:" + vbCrLf & vbCrLf + Me.treeReports.SelectedNode.Text)
      Message.Append(vbCrLf & vbCrLf & "The report will be deleted and removed from all security profiles.")
      Message.Append(vbCrLf & vbCrLf & "If you only want to delete the report from your profile, you may ")
      Message.Append("do so by updating the report permissions in your PDExpress Security Profile.")

    Else
      Message.Append("Are you sure you want to remove your access to the following report:" + vbCrLf & vbCrLf + Me.treeReports.SelectedNode.Text)
    End If

    'Stop if No is selected
    Dim nRet As Integer = 0
    nRet = MsgBox(Message.ToString, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Delete Confirmation")
    ' Only an explicit No stops here; MsgBox with YesNo gives no other way out.
    If nRet = vbNo Then
      Exit Sub
    End If

    'See if the current user is the creator of the template
    If YourReport = True Then
      strSQL = "Delete from RPTH Where RPTHNumber = '" + Replace(sReportNumber, "'", "''") + "'"
      ExecSQLCommand(strSQL, cnString)
      Me.lblMessage.Text = "The selected report was deleted and removed from all security profiles."
    Else
      ' Deletes only the security row pairing this report with this staff ID, so other users keep
      ' their access.
      strSQL = "Delete from SECR Where SECRReportNumber = '" + Replace(sReportNumber, "'", "''") + "' AND SECRStaffID = '" + Replace(LoggedInStaffID, "'", "''") + "'"
      ExecSQLCommand(strSQL, cnString)
      Me.lblMessage.Text = "The selected report access was deleted."
    End If

    'Refresh the tree
    LoadReports()
    ' The Delete button stays hidden until the next selection change shows it again.
    Me.btnDelete.Visible = False

  End Sub

#End Region

#Region "Load Reports"

  Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click

    Call LoadReports()

  End Sub

  ''' <summary>
  ''' Rebuilds the tree from scratch with one flat node per report the staff member is granted,
  ''' sorted by name. It is called on load, by Refresh and after a delete.
  ''' </summary>
  Public Sub LoadReports()

    Dim strSQL As New StringBuilder
    Dim daReports As SqlDataAdapter
    Dim cnSQL As SqlConnection

    ' The tree is hidden and its layout suspended while nodes are cleared and re-added, and both
    ' are restored at the end.
    treeReports.SuspendLayout()
    treeReports.Visible = False

    'Get reports assigned to the current user
    strSQL.Append("Select RPTHName, RPTHCategory, RPTHNumber, RPTHReportID, RPTHFormat From SECR ")
    strSQL.Append("Join RPTH on SECRReportNumber = RPTHNumber ")
    strSQL.Append("Where RPTHFormat in ('A','C') ")
    strSQL.Append("And SECRStaffID = @StaffID ")
    strSQL.Append("Order By RPTHName")

    'Clear all categories
    treeReports.Nodes.Clear()

    'Connect
    cnSQL = New SqlConnection
    cnSQL.ConnectionString = cnString
    cnSQL.Open()

    'Get Data
    Dim dt As New DataTable("Reports")

    'Load the data
    daReports = New SqlDataAdapter(strSQL.ToString, cnSQL)
    ' A Nothing staff ID becomes an empty string, so the parameter always has a value; no match
    ' then leads to the no-reports message below.
    daReports.SelectCommand.Parameters.AddWithValue("@StaffID", If(LoggedInStaffID, ""))
    daReports.Fill(dt)

    'Fill the tree
    Dim LineCount As Integer = 0
    If dt.Rows.Count > 0 Then
      'Show progress bar
      sbProgress.Visible = True
      sbProgress.Maximum = dt.Rows.Count
      ' LineCount starts at 1 when there are rows, and each value is set before the increment.
      ' With 3 rows the bar shows 1, 2, 3 against a Maximum of 3, never past the end.
      LineCount += 1
    End If

    'Fill reports for this category
    Dim RptRow As DataRow
    Dim tnRpt As Telerik.WinControls.UI.RadTreeNode
    For Each RptRow In dt.Rows

      sbProgress.Value = LineCount
      tnRpt = New Telerik.WinControls.UI.RadTreeNode
      tnRpt.Text = RptRow("RPTHName").ToString + " (" + RptRow("RPTHNumber").ToString + ")"

      'Set the color of user reports as blue
      If UCase(Strings.Left(RptRow("RPTHReportID").ToString, 1)) = "U" Then
        tnRpt.ForeColor = Color.Blue
        tnRpt.ToolTipText = "This is a user-defined report"
      Else
        tnRpt.ForeColor = Color.Black
      End If

      'Tag = number and format
      tnRpt.Tag = RptRow("RPTHNumber").ToString + "|" + RptRow("RPTHFormat").ToString

      'Add to parent
      Me.treeReports.Nodes.Add(tnRpt)
      LineCount += 1

    Next

    If dt.Rows.Count = 0 Then
      Dim sMessage As New StringBuilder
      sMessage.Append("No reports have been assigned to your security profile." + vbCrLf + vbCrLf)
      sMessage.Append("Please contact your PDExpress Security Administrator and ask them to update your security profile to include the reports you need.")
      MsgBox(sMessage.ToString, MsgBoxStyle.OkOnly, "You have no assigned Reports")
    End If

    'Hide progress
    sbProgress.Visible = False
    ' The connection stays open for the whole rebuild and is closed only here.
    cnSQL.Close()

    treeReports.ResumeLayout()
    treeReports.Visible = True

  End Sub

#End Region

#Region "Download"

  ''' <summary>
  ''' Saves the selected template to a user-chosen file. Format C writes the stored binary, while A
  ''' and T write the stored layout text.
  ''' </summary>
  Private Sub btnDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownload.Click

    'Download report template from SQL into a disk file
    Dim aryTagValue As Object
    Dim sReportLocation As String
    Dim diskfs As FileStream
    Dim dlgResult As Integer
    Dim daReport As SqlDataAdapter
    Dim cnSQL As SqlConnection
    Dim RptRow As DataRow

    If treeReports.SelectedNodes.Count <> 1 Then Exit Sub

    aryTagValue = Split(treeReports.SelectedNode.Tag, "|")


    'Request location
    dlgSave.FileName = ""
    dlgSave.Title = "Download Report Template"
    ' Only the default extension depends on the format, and another format leaves the previous one
    ' in place.
    Select Case UCase(aryTagValue(1))
      Case "C"
        dlgSave.DefaultExt = "rpt"
      Case "A"
        dlgSave.DefaultExt = "repx"
      Case "T"
        dlgSave.DefaultExt = "rept"
    End Select

    dlgResult = dlgSave.ShowDialog

    ' Both Cancel and an empty file name stop before any database work.
    If dlgResult = Windows.Forms.DialogResult.Cancel Then
      Exit Sub
    End If
    sReportLocation = dlgSave.FileName
    If Len(sReportLocation) = 0 Then
      Exit Sub
    End If

    'Now get the data
    Dim strSQL As New StringBuilder
    strSQL.Append("Select * From RPTH ")
    strSQL.Append("Where RPTHNumber = @ReportNumber")

    'Connect
    cnSQL = New SqlConnection
    cnSQL.ConnectionString = cnString
    cnSQL.Open()

    'Get Data
    Dim dt As New DataTable("Reports")

    'Load the data
    daReport = New SqlDataAdapter(strSQL.ToString, cnSQL)
    daReport.SelectCommand.Parameters.AddWithValue("@ReportNumber", aryTagValue(0))
    daReport.Fill(dt)

    ' The tree can be out of date, so a number that no longer has a row is reported and the
    ' connection is closed before leaving.
    If dt.Rows.Count = 0 Then
      MsgBox("This report template was previously deleted.", MsgBoxStyle.Exclamation, "Unable to download report template")
      cnSQL.Close()
      Exit Sub
    End If

    'Get the row
    RptRow = dt.Rows(0)

    'Open the file
    diskfs = New FileStream(sReportLocation, FileMode.Create)

    ' Matched in any case, like the UCase test above; any other value writes nothing into the file
    ' that FileMode.Create has already created or emptied.
    Select Case UCase(RptRow("RPTHFormat"))
      ' Format C is kept as a binary .rpt in RPTHReportFile and written through a BinaryWriter,
      ' which also closes diskfs.
      Case "C"
        'Get binary from table
        Dim binWriter As BinaryWriter
        binWriter = New BinaryWriter(diskfs)
        'Write the report
        binWriter.Write(RptRow("RPTHReportFile"))
        binWriter.Close()
      ' Formats A and T keep their layout as text in RPTHReportLayout, written through a
      ' StreamWriter over the same stream.
      Case "A"
        Dim txtWriter As TextWriter
        txtWriter = New StreamWriter(diskfs)
        txtWriter.Write(RptRow("RPTHReportLayout"))
        txtWriter.Close()
      Case "T"
        Dim txtWriter As TextWriter
        txtWriter = New StreamWriter(diskfs)
        txtWriter.Write(RptRow("RPTHReportLayout"))
        txtWriter.Close()
    End Select
    diskfs.Close()

    cnSQL.Close()

  End Sub

#End Region


#Region "Upload"

  Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click

    Dim frm As Form = My.Forms.frmUpload
    frm.Show()

  End Sub

#End Region

#Region "Video Tutorial"

  Private Sub btnVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVideo.Click

    'Launch the video tutorial
    Process.Start("http://www.vendor.example/support/portals/0/video/2018/ToolsReports.htm")

  End Sub

#End Region

#Region "SelectedNodeChanged"

  ''' <summary>
  ''' Any selection change shows the Delete and Download buttons, and a delete hides Delete again.
  ''' </summary>
  Private Sub treeReports_SelectedNodeChanged(sender As Object, e As Telerik.WinControls.UI.RadTreeViewEventArgs) Handles treeReports.SelectedNodeChanged

    btnDelete.Visible = True
    Dim aryTagValue As Object = Split(treeReports.SelectedNode.Tag, "|")
    btnDownload.Visible = True

  End Sub
#End Region


#Region "Undeveloped Functions"

  ''' <summary>
  ''' Same dispatch as crViewer_DragDrop, but without the wait cursor for format A.
  ''' </summary>
  Private Sub arViewer_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

    Dim ReportNumber As String = ""
    Dim sReportFormat As String = ""

    If treeReports.SelectedNodes.Count = 0 Then Exit Sub

    Dim aryTagValue

    'Load the last selected
    aryTagValue = Split(treeReports.SelectedNode.Tag, "|")
    ReportNumber = aryTagValue(0)
    sReportFormat = aryTagValue(1)

    'Can't run new reports
    Select Case UCase(sReportFormat)

      Case "C"
        RunCRReport(ReportNumber)

      Case "A"
        RunARReport(ReportNumber)

    End Select

  End Sub

  Private Sub SplitContainer1_Panel2_Paint(sender As Object, e As PaintEventArgs) Handles SplitContainer1.Panel2.Paint


  End Sub

#End Region

End Class
