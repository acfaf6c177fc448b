' Lets a user pick a database view, table or saved query from three tree tabs and drag it into a
' query text box, then run it and browse SELECT results in a spreadsheet grid that can be sorted,
' filtered and saved as a tab-delimited file. A drop fills the text box in one of three ways: from
' a stored view definition, from a column list built from the schema, or from saved query text.
' GetQueryType then decides whether the text runs as a SELECT, as a confirmed UPDATE or DELETE, or
' as any other command. The report designer opened from this form starts from a template layout in
' RPTH bound to the current query's rows, and the nested CommandHandler takes over new, open, save
' and close so that layouts are stored in RPTH with the query text placed in front of them. The
' shared frmDesign field and the public SelectedReportID, ReportName and SaveType fields carry
' state between this form, the handler and the dialog forms.
Imports System.Data.SqlClient
Imports System.Text
Imports FarPoint.Win.Spread
Imports System.IO
Imports DevExpress.XtraReports.Native
Imports DevExpress.XtraReports.UserDesigner

Public Class frmMain

    ''' <summary>
    ''' Written by the report list dialog. OpenReport presets it to "CANCEL" before showing that
    ''' dialog and treats an unchanged value as a cancel; SaveReport presets it to "". The tab title
    ''' "Name (ID)" repeats it for later saves.
    ''' </summary>
    Public SelectedReportID As String = ""
    ''' <summary>
    ''' Preset by SaveReport to "New Report" when the active tab still has that title, or to ""
    ''' otherwise, before frmSave is shown. A SAVEAS inserts this value as the new report's name.
    ''' </summary>
    Public ReportName As String = ""
    ''' <summary>
    ''' Preset to "CANCEL" by SaveReport and expected to be changed by frmSave. It is compared
    ''' upper-cased against SAVE and SAVEAS.
    ''' </summary>
    Public SaveType As String = ""
    ''' <summary>
    ''' Created in btnDesign_Click and registered with the designer's bar manager. MdiChildActivate
    ''' then adds this same instance to each activated document's command service.
    ''' </summary>
    Private cHandler As CommandHandler
    ''' <summary>
    ''' Shared so that the nested CommandHandler and the shared event handlers can reach the
    ''' designer. btnDesign_Click replaces it with a fresh form on every click, so state never
    ''' carries over between designer sessions.
    ''' </summary>
    Private Shared frmDesign As XRDesignForm = New XRDesignForm

    ''' <summary>
    ''' Closing this form ends the whole application, including any designer or settings window
    ''' still open.
    ''' </summary>
    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Application.Exit()
    End Sub

    ''' <summary>
    ''' The design button appears only when startup allows report design. The Views tab is filled
    ''' and selected first, so a drop right after start reads from treeViews.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If startup.ReportDesignAllowed = True Then
            btnDesign.Visible = True
        Else
            btnDesign.Visible = False
        End If
        LoadViews()
        tabstrip.SelectedTab = tabViews
        tabstrip.Visible = True

    End Sub

    ''' <summary>
    ''' The drag carries only the node text. For views and queries the drop handler ignores that
    ''' text and reads the selected node's Tag, so the text matters only for tables.
    ''' </summary>
    Private Sub treeTables_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeTables.MouseDown
        If IsNothing(treeTables.SelectedNode) Then Exit Sub
        treeTables.DoDragDrop(treeTables.SelectedNode.Text, DragDropEffects.Move)
    End Sub

    Private Sub treeQueries_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeQueries.MouseDown
        If IsNothing(treeQueries.SelectedNode) Then Exit Sub
        treeQueries.DoDragDrop(treeQueries.SelectedNode.Text, DragDropEffects.Move)

    End Sub

    Private Sub treeViews_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeViews.MouseDown
        If IsNothing(treeViews.SelectedNode) Then Exit Sub
        treeViews.DoDragDrop(treeViews.SelectedNode.Text, DragDropEffects.Move)
    End Sub

    ''' <summary>
    ''' Only text data gets the Move effect; anything else leaves the effect at None and the drop is
    ''' refused.
    ''' </summary>
    Private Sub txtQuery_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtQuery.DragEnter
        If e.Data.GetDataPresent(DataFormats.Text) Then e.Effect = DragDropEffects.Move

    End Sub

    ''' <summary>
    ''' Which loader runs depends on the tab selected at the moment of the drop, not on the tree the
    ''' drag came from. Run and Save become available, and a SELECT result is run at once.
    ''' </summary>
    Private Sub txtQuery_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtQuery.DragDrop

        Dim strType As String

        btnRun.Visible = True
        btnSaveQuery.Visible = True
        lblMessage.Text = ""

        ' Any other tab name leaves the text box unchanged, but the query type is still checked
        ' and may run.
        Select Case tabstrip.SelectedTab.Name
            Case "tabViews"
                GetViewDefinition(e.Data.GetData(DataFormats.Text).ToString)
            Case "tabTables"
                GetTableDefinition(e.Data.GetData(DataFormats.Text).ToString)
            Case "tabQueries"
                GetQueryDefinition()
        End Select

        'Execute results if select query
        strType = GetQueryType()
        If strType = "SELECT" Then
            RunSelectQuery()
        Else
            ' Results from an earlier query are cleared so they are not shown beside text that is
            ' not a SELECT.
            fpResults.Reset()
        End If

    End Sub

    ''' <summary>
    ''' The view is found by the selected node's Tag, which LoadViews fills with VIEWID; the
    ''' ViewName argument is not used. Apostrophes are doubled so the ID stays inside the SQL string
    ''' literal.
    ''' </summary>
    Private Sub GetViewDefinition(ByVal ViewName As String)

        Dim strSQL As String = ""
        Dim strText As String = ""

        strText = Common.GetValue("Select VIEWDefinition From Views Where VIEWID = '" & Replace(CStr(treeViews.SelectedNode.Tag), "'", "''") & "'", cnString)

        ' Stored definitions mark line breaks as <BR>. Turning them into CR LF gives txtQuery real
        ' lines, which ExpandViewWildcards indexes with Lines(1).
        strText = Replace(strText, "<BR>", vbCr & vbLf)

        txtQuery.Text = strText

        'Expand column wildcard inside query
        If InStr(strText, "Information_Schema.Columns") = 0 Then ExpandViewWildcards()


    End Sub

    ''' <summary>
    ''' Expects the select list on the second line of the text (Lines(1)) as comma-separated
    ''' entries, for example "Room.*, Staff.*". Each entry with spaces removed is looked up as a
    ''' table name after ".*" is cut off, and every occurrence of the entry anywhere in the text is
    ''' replaced by that table's columns in ordinal order. One connection stays open for all the
    ''' lookups and is closed after the loop.
    ''' </summary>
    Private Sub ExpandViewWildcards()

        Dim cn As SqlConnection
        Dim strSearch()
        Dim S As String
        Dim tbl As String = ""
        Dim da As SqlDataAdapter
        Dim dt As DataTable
        Dim SQL As StringBuilder
        Dim ReturnString As StringBuilder
        Dim first As Boolean
        Dim row As DataRow
        Dim strSQL As String


        'Remove all documentation lines from query
        strSQL = txtQuery.Text
        first = True

        cn = New SqlConnection
        cn.ConnectionString = cnString
        cn.Open()

        ' The text must have at least two lines for Lines(1) to exist. Because spaces are
        ' stripped, an entry written as "Room . *" becomes "Room.*", which no longer matches the
        ' text it came from, so that entry is not replaced.
        strSearch = Split(Replace(txtQuery.Lines(1), " ", ""), ",")

        For Each S In strSearch

            ' "Staff.*" gives the table name "Staff". An entry without ".*", such as a plain
            ' column, is passed to the schema query unchanged and normally finds no rows.
            tbl = Replace(S, ".*", "")

            'Build query
            SQL = New StringBuilder
            SQL.Append("Select Column_name From Information_Schema.Columns ")
            SQL.Append("Where Table_Name = @TableName Order By Ordinal_Position")

            ' A new adapter is made for each entry and shares the open connection. The table name
            ' goes in as a parameter, so the entry text is never spliced into the SQL.
            da = New SqlDataAdapter(SQL.ToString, cn)
            da.SelectCommand.Parameters.AddWithValue("@TableName", tbl)
            dt = New DataTable("Dictionary")
            da.Fill(dt)

            ' string builder to hold the individual records 
            ReturnString = New StringBuilder
            ' enumerates the records and adds them to the string builder 
            For Each row In dt.Rows
                ReturnString.Append(row("Column_name").ToString & ", ")
            Next

            If ReturnString.Length = 0 Then
                ' An entry that names no table (a plain column, or a table since dropped) is left
                ' as written.
            ElseIf first Then
                ' Every occurrence of the entry in the text is replaced by the bare column list,
                ' without a table prefix. Example: "Room.*" with columns RoomID and RoomName
                ' becomes "RoomID, RoomName".
                strSQL = Replace(strSQL, S, Microsoft.VisualBasic.Left(ReturnString.ToString, Len(ReturnString.ToString) - 2))
            Else
                strSQL = Replace(strSQL, S, vbCrLf & Microsoft.VisualBasic.Left(ReturnString.ToString, Len(ReturnString.ToString) - 2))
            End If

            ' Each adapter is disposed at the end of its pass. The connection is closed once,
            ' after every entry has been handled.
            da.Dispose()                        ' release resources

        Next

        cn.Close()


        'Return updated string
        txtQuery.Text = strSQL

    End Sub
    ''' <summary>
    ''' Builds a SELECT that lists every column of the dropped table by name, in ordinal order, and
    ''' puts it in the text box. The table name comes from the dragged node text.
    ''' </summary>
    Private Sub GetTableDefinition(ByVal TableName As String)

        Dim da As SqlDataAdapter
        Dim cn As SqlConnection
        Dim SQL As StringBuilder
        Dim ReturnString As StringBuilder
        Dim row As DataRow

        SQL = New StringBuilder
        SQL.Append("Select Column_name From Information_Schema.Columns ")
        SQL.Append("Where Table_Name = @TableName Order By Ordinal_Position")

        cn = New SqlConnection
        cn.ConnectionString = cnString
        cn.Open()

        Dim dt As DataTable = New DataTable("Dictionary")
        da = New SqlDataAdapter(SQL.ToString, cn)
        da.SelectCommand.Parameters.AddWithValue("@TableName", TableName)
        da.Fill(dt)

        ' string builder to hold the individual records 
        ReturnString = New StringBuilder
        ' enumerates the records and adds them to the string builder 
        For Each row In dt.Rows
            ReturnString.Append(row("Column_name").ToString & ", ")
        Next

        ' For a table Room with columns RoomID and RoomName this gives "Select " + CRLF + "RoomID,
        ' RoomName " + CRLF + "From Room". Left drops the trailing ", " by cutting two characters
        ' from the built list.
        txtQuery.Text = "Select " & vbCrLf & Microsoft.VisualBasic.Left(ReturnString.ToString, Len(ReturnString.ToString) - 2) & " " & vbCrLf & "From " & TableName

        cn.Close()

    End Sub
    Private Sub GetQueryDefinition()
        ' Reads the saved SQL text by QERYID, taken from the selected node's Tag with apostrophes
        ' doubled for the literal.
        txtQuery.Text = Common.GetValue("Select QERYSQLCommand From QERY Where QERYID = '" & Replace(CStr(treeQueries.SelectedNode.Tag), "'", "''") & "'", cnString)
    End Sub
    ''' <summary>
    ''' Fills treeTables with base table names, sorted by name. Node text alone identifies each
    ''' table; no Tag is set.
    ''' </summary>
    Private Sub LoadTables()

        treeTables.Nodes.Clear()

        Dim da As SqlDataAdapter
        Dim cn As SqlConnection
        Dim SQL As StringBuilder
        Dim row As DataRow
        Dim n As Integer

        'Set up a string builder to get the table content
        SQL = New StringBuilder
        SQL.Append("Select Table_Name From Information_Schema.Tables Where Table_Type = 'Base Table'")

        'Only show most popular tables
        If chkFrequentlyUsedTables.Checked = True Then
            ' When checked, only these eleven named tables are listed. Otherwise every base table
            ' is listed except dtproperties and sysdiagrams.
            SQL.Append("And Table_Name in ('Activity','Building','Certification','Course','Facility','Presenter','Registration','Room','Section','Session','Staff') Order By Table_Name")
        Else
            SQL.Append("And Table_Name Not in ('dtproperties','sysdiagrams') Order By Table_Name")
        End If


        cn = New SqlConnection
        cn.ConnectionString = cnString
        cn.Open()

        Dim dt As DataTable = New DataTable("Tables")
        da = New SqlDataAdapter(SQL.ToString, cn)
        da.Fill(dt)
        n = 0

        ' The progress bar appears only when there are rows. Here n runs from 0 to Count-1, so
        ' Value never passes Maximum.
        If dt.Rows.Count > 0 Then
            sbProgress.Visible = True
            sbProgress.Maximum = dt.Rows.Count
        End If

        For Each row In dt.Rows
            sbProgress.Value = n
            treeTables.Nodes.Add(row("TABLE_Name").ToString)
            n += 1
        Next row

        sbProgress.Visible = False
        cn.Close()

    End Sub
    ''' <summary>
    ''' Fills treeViews from the Views table. Each node shows VIEWName and keeps VIEWID in its Tag,
    ''' which GetViewDefinition uses for the lookup.
    ''' </summary>
    Private Sub LoadViews()

        treeViews.Nodes.Clear()

        Dim da As SqlDataAdapter
        Dim cn As SqlConnection
        Dim SQL As StringBuilder
        Dim row As DataRow
        Dim n As Integer
        Dim V As Telerik.WinControls.UI.RadTreeNode

        'Set up a string builder to get the table content
        SQL = New StringBuilder
        SQL.Append("Select VIEWName, VIEWID From Views ")
        SQL.Append("Order By VIEWName")

        cn = New SqlConnection
        cn.ConnectionString = cnString
        cn.Open()

        Dim dt As DataTable = New DataTable("Views")
        da = New SqlDataAdapter(SQL.ToString, cn)
        da.Fill(dt)
        n = 0
        If dt.Rows.Count > 0 Then
            sbProgress.Visible = True
            sbProgress.Maximum = dt.Rows.Count
            ' Starting n at 1 makes the bar run from 1 to Count. With 3 rows the values are 1, 2
            ' and 3 against a Maximum of 3.
            n += 1
        End If
        For Each row In dt.Rows
            sbProgress.Value = n
            V = New Telerik.WinControls.UI.RadTreeNode
            V.Text = row("VIEWName").ToString
            V.Tag = row("VIEWID").ToString
            treeViews.Nodes.Add(V)
            n += 1
        Next row

        sbProgress.Visible = False
        cn.Close()

    End Sub
    ''' <summary>
    ''' Fills treeQueries with saved queries sorted by name. Each node keeps QERYID in its Tag,
    ''' which GetQueryDefinition and btnDeleteQueries_Click use.
    ''' </summary>
    Private Sub LoadQueries()

        treeQueries.Nodes.Clear()

        Dim da As SqlDataAdapter
        Dim cn As SqlConnection
        Dim SQL As StringBuilder
        Dim row As DataRow
        Dim n As Integer
        Dim Q As Telerik.WinControls.UI.RadTreeNode

        'Set up a string builder to get the table content
        SQL = New StringBuilder
        SQL.Append("Select QERYID, QERYSQLCommand, QERYName From QERY Order By QERYName")

        cn = New SqlConnection
        cn.ConnectionString = cnString
        cn.Open()

        Dim dt As DataTable = New DataTable("Queries")
        da = New SqlDataAdapter(SQL.ToString, cn)
        da.Fill(dt)
        n = 0
        If dt.Rows.Count > 0 Then
            sbProgress.Visible = True
            sbProgress.Maximum = dt.Rows.Count
            n += 1
        End If

        For Each row In dt.Rows
            sbProgress.Value = n
            Q = New Telerik.WinControls.UI.RadTreeNode
            ' A query saved without a name is labelled by the start of its SQL. A 200-character
            ' command shows its first 147 characters plus "...", which is 150 in all; shorter text
            ' is shown whole.
            If IsDBNull(row("QERYName")) Then
                If Len(row("QERYSQLCommand").ToString) > 147 Then
                    Q.Text = Microsoft.VisualBasic.Left(row("QERYSQLCommand").ToString, 147) & "..."
                Else
                    Q.Text = Microsoft.VisualBasic.Left(row("QERYSQLCommand").ToString, 147)
                End If
            Else
                Q.Text = row("QERYName").ToString
            End If
            Q.Tag = row("QERYID").ToString
            treeQueries.Nodes.Add(Q)
            n += 1
        Next row

        sbProgress.Visible = False
        cn.Close()

    End Sub
    ''' <summary>
    ''' Clears the text, the grid and the message, then hides every action button. Emptying the text
    ''' also raises TextChanged, which hides Save and Run again.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click

        txtQuery.Text = ""
        txtQuery.Focus()
        lblMessage.Text = ""
        btnSaveResults.Visible = False
        fpResults.Sheets(0).Reset()
        btnSaveQuery.Visible = False
        btnDeleteQueries.Visible = False
        btnRun.Visible = False
        tabstrip.SelectedTab = tabViews

    End Sub

    ''' <summary>
    ''' The query type is taken before the "**" markers are removed, so it is judged on the text as
    ''' typed.
    ''' </summary>
    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click

        Dim strType As String
        Dim intResponse As Integer
        Dim sbPrompt As StringBuilder

        strType = GetQueryType()

        'Get rid of documentation lines
        txtQuery.Text = Replace(txtQuery.Text, "**", "")

        'Process update and delete queries differently
        Select Case strType
            ' A SELECT runs without asking. UPDATE and DELETE need an OK first. Anything
            ' unrecognized, such as an INSERT or a keyword followed by a tab, runs at once through
            ' the Case Else branch.
            Case "SELECT"
                RunSelectQuery()
            Case "UPDATE", "DELETE"
                ' Run Non Select Query (Unless an Error Occurs)
                sbPrompt = New StringBuilder
                sbPrompt.Append("You are about to run a mass update query.  There is no undo for this." & vbCrLf & vbCrLf)
                sbPrompt.Append("You must restore the database from a back up if the Query produces unintended results." & vbCrLf & vbCrLf)
                sbPrompt.Append("Are you sure you want to proceed?" & vbCrLf)
                intResponse = MsgBox(sbPrompt.ToString, MsgBoxStyle.OkCancel + MsgBoxStyle.Information, "Mass Update Confirmation")
                ' Cancel runs nothing.
                If intResponse = MsgBoxResult.Ok Then RunNonRecordQuery()
            Case Else
                RunNonRecordQuery()
        End Select


    End Sub
    ''' <summary>
    ''' Sends the whole text box as one command batch. The grid and the Save Results button are
    ''' cleared first, so no earlier results can be saved against this command.
    ''' </summary>
    Private Sub RunNonRecordQuery()

        fpResults.Sheets(0).Reset()
        btnSaveResults.Visible = False
        lblMessage.Text = ""

        Dim cn As SqlConnection
        cn = New SqlConnection
        cn.ConnectionString = cnString
        cn.Open()

        Dim cmd As SqlCommand = New SqlCommand
        cmd.CommandType = CommandType.Text
        cmd.Connection = cn

        'Get SQL statement from Text Box.
        cmd.CommandText = txtQuery.Text

        Try
            ' If the command fails, the server's message is shown, the connection is closed and
            ' the success message is skipped.
            cmd.ExecuteNonQuery() ' Execute the command.
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Unable to Run Query")
            cmd = Nothing
            cn.Close()
            Exit Sub ' Exit the sub, execution will not continue.
        End Try

        cn.Close()
        lblMessage.Text = "The query completed successfully."
        MsgBox("The query completed successfully.", MsgBoxStyle.Information, "Query Completed Successfully")

    End Sub
    ''' <summary>
    ''' Fills a DataTable from the text box and copies every cell into sheet 0 as a string, in row
    ''' order. Some columns are masked by name and some values are normalized on the way.
    ''' </summary>
    Private Sub RunSelectQuery()

        Dim strData As String
        Dim cn As SqlConnection
        Dim da As SqlDataAdapter
        Dim row As DataRow
        Dim cRow As Integer = 0
        Dim cCol As Integer = 0

        fpResults.Sheets(0).Reset()
        lblMessage.Text = ""

        ' Open Connection to the database 
        cn = New SqlConnection
        cn.ConnectionString = cnString
        cn.Open()

        Try

            ' Get the Data. The operation is aborted if an error occurs.
            Dim dt As DataTable = New DataTable("Tables")
            da = New SqlDataAdapter(txtQuery.Text, cn)
            da.Fill(dt)

            '  If records were returned, write column headings
            If dt.Rows.Count > 0 Then
                SetColumnHeadings(dt, fpResults)
                fpResults.Sheets(0).RowCount = dt.Rows.Count
                sbProgress.Visible = True
                sbProgress.Maximum = dt.Rows.Count
                ' SuspendLayout here is matched by ResumeLayout in Finally, which also runs when
                ' there are no rows or when Fill fails.
                fpResults.SuspendLayout()
            End If


            strData = ""

            For Each row In dt.Rows

                For cCol = 0 To dt.Columns.Count - 1
                    ' Matching uses the upper-cased column name. The PIN and SSN columns show real
                    ' values only when ShowPasswords or ShowSSNs is set, and the encrypted columns
                    ' are always replaced by a label.
                    Select Case UCase(dt.Columns(cCol).ColumnName)
                        Case "STAFPIN"
                            If ShowPasswords Then
                                strData = row(cCol).ToString
                            Else
                                strData = "(Not Displayed)"
                            End If
                        Case "STAFSSN"
                            If ShowSSNs Then
                                strData = row(cCol).ToString
                            Else
                                strData = "(Not Displayed)"
                            End If
                        Case "STAFPIN_ENCRYPTED", "STAFSSN_ENCRYPTED"
                            strData = "(Encrypted)"
                        Case Else
                            strData = row(cCol).ToString
                    End Select

                    ' Dates that print as midnight on 1 Jan 1900 become empty, booleans become 0
                    ' and 1, and tabs, CR LF, CR and apostrophes are removed. The date test
                    ' compares text, so it matches only when the current culture formats dates
                    ' this way.
                    If strData = "1/1/1900 12:00:00 AM" Then strData = ""
                    If strData = "False" Then strData = "0"
                    If strData = "True" Then strData = "1"
                    strData = Replace(strData, vbTab, "")
                    strData = Replace(strData, vbCrLf, "")
                    strData = Replace(strData, vbCr, "")
                    strData = Replace(strData, "'", "")

                    fpResults.Sheets(0).SetValue(cRow, cCol, strData)
                Next

                sbProgress.Value = cRow
                cRow += 1

                ' Update screen every 50
                If cRow Mod 50 = 0 Then Application.DoEvents()

            Next

            'Update the message label
            If dt.Rows.Count > 0 Then
                lblMessage.Text = dt.Rows.Count & " records returned by query."
                btnSaveResults.Visible = True
                sbProgress.Visible = False
            Else
                btnSaveResults.Visible = False
                lblMessage.Text = "0 records returned by query."
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Unable to Run Query")
        Finally
            fpResults.ResumeLayout()
            cn.Close()  ' Close the connection

        End Try

    End Sub
    ''' <summary>
    ''' Makes the sheet have one column per DataTable column, each labelled with the column name.
    ''' All header cells share one renderer that does not wrap. Each column gets its preferred width
    ''' plus 40, with sorting and filtering turned on; btnSaveResults_Click later reads the filter
    ''' state.
    ''' </summary>
    Private Sub SetColumnHeadings(ByVal TblData As DataTable, ByVal DestinationSheet As FpSpread)

        Dim Column As Integer = 0
        Dim renderer As FarPoint.Win.Spread.CellType.ColumnHeaderRenderer

        ' resize spreadsheet to match table
        DestinationSheet.Sheets(0).ColumnCount = TblData.Columns.Count

        For Column = 0 To TblData.Columns.Count - 1
            DestinationSheet.Sheets(0).Columns(Column).Label = TblData.Columns(Column).ColumnName
        Next Column

        renderer = New FarPoint.Win.Spread.CellType.ColumnHeaderRenderer
        renderer.WordWrap = False

        For Each col As FarPoint.Win.Spread.Column In DestinationSheet.Sheets(0).ColumnHeader.Columns
            col.Renderer = renderer
        Next

        DestinationSheet.Sheets(0).DataAutoSizeColumns = False
        For Each col As FarPoint.Win.Spread.Column In DestinationSheet.Sheets(0).Columns
            ' RunSelectQuery calls this before any cell values are written, so the preferred width
            ' is measured from what the column holds at that point, widened by 40.
            col.Width = DestinationSheet.Sheets(0).GetPreferredColumnWidth(col.Index, False) + 40
            col.AllowAutoSort = True
            col.AllowAutoFilter = True
        Next

    End Sub
    ''' <summary>
    ''' Searches the whole text, ignoring case, for each keyword followed by a space or CR LF, and
    ''' checks SELECT first. "Update Staff Set X = (Select ...)" therefore counts as SELECT, and
    ''' text with none of the three keywords gives UNRECOGNIZED.
    ''' </summary>
    Private Function GetQueryType() As String
        Dim Result As String = "UNRECOGNIZED"
        If InStr(txtQuery.Text, "Select ", CompareMethod.Text) > 0 Or InStr(txtQuery.Text, "Select" & vbCrLf, CompareMethod.Text) > 0 Then
            Result = "SELECT"
        ElseIf InStr(txtQuery.Text, "Update ", CompareMethod.Text) > 0 Or InStr(txtQuery.Text, "Update" & vbCrLf, CompareMethod.Text) > 0 Then
            Result = "UPDATE"
        ElseIf InStr(txtQuery.Text, "Delete ", CompareMethod.Text) > 0 Or InStr(txtQuery.Text, "Delete" & vbCrLf, CompareMethod.Text) > 0 Then
            Result = "DELETE"
        End If

        Return Result

    End Function
    ''' <summary>
    ''' The tree is hidden while it refills, so nodes do not show one by one. The delete button is
    ''' hidden because no query is selected on this tab.
    ''' </summary>
    Private Sub tabTables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabTables.Click
        treeTables.SuspendLayout() : treeTables.Visible = False
        LoadTables()
        btnDeleteQueries.Visible = False
        treeTables.ResumeLayout() : treeTables.Visible = True
    End Sub

    ''' <summary>
    ''' Reloads saved queries each time the tab is clicked. Delete stays hidden until
    ''' treeQueries_SelectedNodeChanged shows it again.
    ''' </summary>
    Private Sub tabQueries_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabQueries.Click
        treeQueries.SuspendLayout() : treeQueries.Visible = False
        LoadQueries()
        btnDeleteQueries.Visible = False
        treeQueries.ResumeLayout() : treeQueries.Visible = True
    End Sub

    ''' <summary>
    ''' Reloads views each time the tab is clicked, the same way LoadViews runs at form load.
    ''' </summary>
    Private Sub tabViews_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabViews.Click
        treeViews.SuspendLayout() : treeViews.Visible = False
        LoadViews()
        btnDeleteQueries.Visible = False
        treeViews.ResumeLayout() : treeViews.Visible = True
    End Sub

    Private Sub btnSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSettings.Click

        ' Shows the settings form without blocking, so both forms stay usable.
        frmSettings.Show()

    End Sub
    ''' <summary>
    ''' Copies the grid into fpresults2, keeping only rows not hidden by the grid's filter and in
    ''' their current order, then writes it as tab-delimited text with the column labels as the
    ''' header row.
    ''' </summary>
    Private Sub btnSaveResults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveResults.Click

        Dim intResponse As Integer
        Dim FileName As String
        Dim col As FarPoint.Win.Spread.Column
        Dim n As Integer = 0
        Dim strContent As Object
        Dim m As Integer

        dlgSave.FileName = ""
        dlgSave.Title = "Save Query Results"
        dlgSave.Filter = "Text (Tab Delimited) | *.txt"
        intResponse = dlgSave.ShowDialog

        'User selected cancel
        If intResponse = DialogResult.Cancel Then Exit Sub

        FileName = dlgSave.FileName

        If Len(FileName) = 0 Then Exit Sub
        ' Only the last three characters are checked, ignoring case. "out.TXT" passes, and so does
        ' a name ending in "txt" with no dot.
        If LCase(Microsoft.VisualBasic.Right(FileName, 3)) <> "txt" Then
            MsgBox("The file must have a .txt extension.", MsgBoxStyle.Information, "Unrecognized File Type")
            Exit Sub
        End If

        'Eliminate the hidden columns
        fpresults2.Reset()

        Application.DoEvents() : Me.Cursor = Cursors.WaitCursor

        fpresults2.SuspendLayout()

        sbProgress.Visible = True
        sbProgress.Maximum = fpResults.Sheets(0).Columns.Count

        For Each col In fpResults.Sheets(0).Columns
            ' Within each column, n counts up from 0 over the rows that pass the filter. The
            ' filter hides whole rows, so every column packs the same rows into the same
            ' positions.
            n = 0
            fpresults2.Sheets(0).Columns(col.Index).Label = fpResults.Sheets(0).Columns(col.Index).Label
            For m = 0 To fpResults.Sheets(0).Rows.Count - 1
                If fpResults.Sheets(0).RowFilter.IsRowFilteredOut(m) = False Then
                    strContent = fpResults.Sheets(0).GetValue(m, col.Index)
                    fpresults2.Sheets(0).SetValue(n, col.Index, strContent)

                    n += 1
                    ' Rows are added 50 at a time as they fill up. With 100 rows allocated,
                    ' writing the 100th visible row makes n equal 100 and grows the sheet to 150.
                    If n = fpresults2.Sheets(0).Rows.Count Then fpresults2.Sheets(0).Rows.Count = n + 50
                End If

                ' The progress value is the current column index, set on every row of that column.
                sbProgress.Value = col.Index
            Next

            If col.Index Mod 50 = 0 Then Application.DoEvents()
        Next col

        ' The column count is set to match the source once copying is done.
        fpresults2.Sheets(0).Columns.Count = fpResults.Sheets(0).Columns.Count

        sbProgress.Visible = False
        fpresults2.ResumeLayout()
        Application.DoEvents()


        ' Rows end with CR LF, columns are separated by tabs, and only the custom column header
        ' labels are written as headers.
        fpresults2.Sheets(0).SaveTextFile(FileName, True, FarPoint.Win.Spread.Model.IncludeHeaders.ColumnHeadersCustomOnly, vbCrLf, vbTab, "")

        lblMessage.Text = "Query results saved to " & FileName & "."
        Me.Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' Changing the checkbox reloads treeTables at once with the other table list.
    ''' </summary>
    Private Sub chkFrequentlyUsedTables_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFrequentlyUsedTables.CheckedChanged
        treeTables.SuspendLayout() : treeTables.Visible = False
        LoadTables()
        treeTables.ResumeLayout() : treeTables.Visible = True
    End Sub

    ''' <summary>
    ''' Run and Save are shown whenever the text has any character and hidden when it is empty.
    ''' </summary>
    Private Sub txtQuery_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtQuery.KeyUp
        If Len(txtQuery.Text) > 0 Then
            btnSaveQuery.Visible = True : btnRun.Visible = True
        Else
            btnSaveQuery.Visible = False : btnRun.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Saves the current text as a new QERY row under a name the user types. A cancelled InputBox
    ''' returns an empty string, which stops here. Names with an apostrophe are refused, and names
    ''' up to 150 characters are accepted.
    ''' </summary>
    Private Sub btnSaveQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveQuery.Click

        Dim strName As String
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim p1 As SqlParameter
        Dim p2 As SqlParameter

        strName = InputBox("Enter a name for this query.", "Query Name")

        If Len(strName) = 0 Then Exit Sub
        If InStr(strName, "'") > 0 Then
            MsgBox("Query names may not contain apostrophes.", MsgBoxStyle.Information, "Unable to Save Query")
            Exit Sub
        End If
        If Len(strName) > 150 Then
            MsgBox("Query names must be less than 150 characters in length.", MsgBoxStyle.Information, "Unable to Save Query")
            Exit Sub
        End If

        cn = New SqlConnection
        cn.ConnectionString = cnString
        cn.Open()

        cmd = New SqlCommand
        cmd.CommandType = CommandType.Text
        cmd.Connection = cn

        'Get SQL statement from Text Box.
        cmd.CommandText = "Insert Into QERY (QERYName,QERYSQLCommand) Values (@QUERYNAME,@SQLCOMMAND)"

        'Add the name
        p1 = New SqlParameter
        p1.ParameterName = "@QUERYNAME"
        p1.Value = strName
        cmd.Parameters.Add(p1)

        'Add the query
        p2 = New SqlParameter
        p2.ParameterName = "@SQLCOMMAND"
        p2.Value = txtQuery.Text
        cmd.Parameters.Add(p2)

        cmd.ExecuteNonQuery()
        cmd = Nothing
        cn.Close()

        ' The list is reloaded so the new entry shows, and the Queries tab is selected.
        LoadQueries()
        lblMessage.Text = "Query successfully added."
        tabstrip.SelectedTab = tabQueries

    End Sub
    ''' <summary>
    ''' Needs at least one selected node, but deletes only the row whose QERYID is in SelectedNode's
    ''' Tag. A No answer stops; any other answer deletes.
    ''' </summary>
    Private Sub btnDeleteQueries_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteQueries.Click

        If treeQueries.SelectedNodes.Count = 0 Then Exit Sub

        Dim SQL As String = ""
        Dim result As Integer = 0

        result = MsgBox("Are you sure you want to delete the selected query?", MsgBoxStyle.YesNo, "Delete Confirmation")
        If result = MsgBoxResult.No Then Exit Sub

        'Delete the current query
        SQL = "Delete from QERY Where QERYID = '" & Replace(CStr(treeQueries.SelectedNode.Tag), "'", "''") & "'"
        Common.ExecSQLCommand(SQL, cnString)
        lblMessage.Text = "The selected query was successfully deleted."

        'Refresh the query control
        LoadQueries()
        btnDeleteQueries.Visible = False

    End Sub

    Private Sub btnVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVideo.Click
        ' Opens a fixed help page through the system's default handler for the address.
        Process.Start("http://www.vendor.example/support/video/2018/ToolsQuery.htm")
    End Sub

    Private Sub txtQuery_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtQuery.KeyDown
        ' Runs on the V key going down, before pasted text is in the box, so it sees the earlier
        ' text. TextChanged sets the final state after the paste.
        If e.KeyCode = Keys.V Then
            If Len(txtQuery.Text) > 0 Then
                btnSaveQuery.Visible = True : btnRun.Visible = True
            Else
                btnSaveQuery.Visible = False : btnRun.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fires for every change, whether typed, pasted, dropped or set in code, so it alone keeps Run
    ''' and Save in step with the text.
    ''' </summary>
    Private Sub txtQuery_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtQuery.TextChanged
        If Len(txtQuery.Text) > 0 Then
            btnSaveQuery.Visible = True : btnRun.Visible = True
        Else
            btnSaveQuery.Visible = False : btnRun.Visible = False
        End If
    End Sub

    Private Sub treeQueries_SelectedNodeChanged(ByVal sender As System.Object, ByVal e As Telerik.WinControls.UI.RadTreeViewEventArgs) Handles treeQueries.SelectedNodeChanged
        ' Any node selection shows the delete button; the tab click handlers hide it again.
        btnDeleteQueries.Visible = True
    End Sub

    ''' <summary>
    ''' Builds a new designer each time and wires four things: panel setup for every loaded panel,
    ''' the shared command handler, per-document handler registration, and the load hook. With a
    ''' SELECT that has returned rows, a template layout is opened, bound to the current query's
    ''' data, in a tab titled "New Report". Otherwise the designer opens empty with toolbar links 0
    ''' and 2 hidden. It is shown modally, so this method returns only when the designer closes.
    ''' </summary>
    Private Sub btnDesign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDesign.Click
        frmDesign = New XRDesignForm
        AddHandler frmDesign.DesignMdiController.DesignPanelLoaded, New DesignerLoadedEventHandler(AddressOf DesignMdiController_DesignPanelLoaded)
        cHandler = New CommandHandler(Nothing)
        frmDesign.DesignBarManager.RegisterCommandHandler(cHandler)
        AddHandler frmDesign.MdiChildActivate, AddressOf MdiChildActivate

        If HasValidQuery() Then
            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim da2 As SqlDataAdapter

            Dim BArray As Byte()
            cn = New SqlConnection
            cn.ConnectionString = cnString
            cn.Open()

            Dim StrReport As String = ""
            Dim strSQL As String

            ' The template is a row in format T whose name starts with "$". Its own layout is used
            ' and any query embedded in it is dropped.
            strSQL = "Select RPTHReportLayout From RPTH Where RPTHFormat = 'T' AND RPTHName Like '$%'"

            ' Get the Data. The operation is aborted if an error occurs.
            Dim dt As DataTable = New DataTable("Query")
            da2 = New SqlDataAdapter(strSQL, cn)
            da2.Fill(dt)

            Dim LayoutRow As DataRow
            ' At least one template row must exist; Rows(0) on an empty table throws.
            LayoutRow = dt.Rows(0)

            Dim strQuery() As String

            strQuery = ExtractQueryFromLayout(LayoutRow("RPTHReportLayout").ToString)
            StrReport = strQuery(1)
            ' The login in the layout's connection string is replaced with the current one before
            ' the layout is loaded.
            StrReport = UpdateConnectionString(StrReport)
            BArray = System.Text.Encoding.UTF8.GetBytes(StrReport)
            Dim ms As New MemoryStream(BArray)
            Dim report As DevExpress.XtraReports.UI.XtraReport = DevExpress.XtraReports.UI.XtraReport.FromStream(ms, True)
            Dim myDataSet As New DataSet
            myDataSet.DataSetName = "PDExpress"
            ' The query runs again into a table named "Query" inside the dataset, so the field
            ' list shows the same columns as the grid.
            da = New SqlDataAdapter(txtQuery.Text, cnString)
            report.DataAdapter = da
            da.Fill(myDataSet, "Query")
            report.DataSource = myDataSet
            ' Tag keeps the query text. SaveReport passes it to EmbedQueryInLayout so that
            ' reopening the report can query again.
            report.Tag = txtQuery.Text

            frmDesign.DesignMdiController.CreateNewReport()
            frmDesign.ActiveDesignPanel.OpenReport(report)
            cn.Close()
            AddHandler frmDesign.Load, AddressOf frmDesign_Load
            ' The newest tab page is titled "New Report". SaveReport checks for this title to
            ' preset ReportName.
            frmDesign.DesignMdiController.XtraTabbedMdiManager.Pages(frmDesign.DesignMdiController.XtraTabbedMdiManager.Pages.Count - 1).Text = "New Report"
        Else
            AddHandler frmDesign.Load, AddressOf frmDesign_Load
            ' Toolbar link 2 is shown again by OpenReport and NewReport once a report is open.
            frmDesign.DesignBarManager.Toolbar.ItemLinks(0).Visible = False
            frmDesign.DesignBarManager.Toolbar.ItemLinks(2).Visible = False
        End If

        frmDesign.DesignBarManager.Toolbar.ItemLinks(3).Visible = False
        frmDesign.DesignBarManager.MainMenu.Visible = False
        frmDesign.ShowDialog()

    End Sub
    ''' <summary>
    ''' Shared, so it reads txtQuery and fpResults on the form's default instance. It returns True
    ''' only when the text is not empty, contains SELECT in any case, and the grid holds at least
    ''' one row; a SELECT that returned 0 rows gives False.
    ''' </summary>
    Public Shared Function HasValidQuery() As Boolean
        Dim Result As Boolean = True
        If Len(frmMain.txtQuery.Text) > 0 Then
            If InStr(UCase(frmMain.txtQuery.Text), "SELECT") > 0 Then
                If frmMain.fpResults.Sheets(0).RowCount <= 0 Then Result = False
            Else
                'Unacceptable query type, only select queries are allowed.
                Result = False
            End If
        Else
            Result = False
        End If
        Return Result
    End Function
    ''' <summary>
    ''' BeginInvoke places AddCommandHandler in the message queue, so it registers another
    ''' CommandHandler after this Load handler has finished. It also restores the cursor and sets
    ''' the designer caption.
    ''' </summary>
    Private Sub frmDesign_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Invoke an action on the GUI thread.

        Me.BeginInvoke(New MethodInvoker(AddressOf AddCommandHandler))
        Me.Cursor = Cursors.Default
        frmDesign.Text = "PDExpress Report Designer"

    End Sub
    ''' <summary>
    ''' Runs each time a document becomes active. It adds the shared cHandler to that document's
    ''' command service and expands the field list. There must be an active design panel for
    ''' GetService to be called.
    ''' </summary>
    Private Sub MdiChildActivate(ByVal sender As Object, ByVal e As EventArgs)
        'Register the command handler for every new report document, and reuse the existing Field List instead of creating a new one for every document switch. 
        Dim rcs As ReportCommandService = DirectCast(frmDesign.ActiveDesignPanel.GetService(GetType(ReportCommandService)), ReportCommandService)
        rcs.AddCommandHandler(cHandler)
        Dim dockPanel As FieldListDockPanel = frmDesign.DesignDockManager(DesignDockPanelType.FieldList)
        dockPanel.ExpandAll()
    End Sub
    ''' <summary>
    ''' Stores a layout as the query text, a "|" and the layout. Layouts start with "///". A fresh
    ''' layout "/// &lt;XRTypeInfo&gt;..." with query "Select a From t" becomes "Select a From t|///
    ''' &lt;XRTypeInfo&gt;...", and Replace puts the prefix in front of every occurrence of that
    ''' marker. A layout that already holds "|///" keeps what follows it and gets the new query in
    ''' front; any other layout is returned without a query.
    ''' </summary>
    Public Function EmbedQueryInLayout(ByVal ReportLayout As String, ByVal Query As String) As String

        'The query is embedded with the layout to enable reports to add the proper query to the dataset when reopened.

        'This is a new report layout (No query in it yet).
        If Microsoft.VisualBasic.Left(ReportLayout, 3) = "///" Then
            ReportLayout = Replace(ReportLayout, "/// <XRTypeInfo>", Query & "|/// <XRTypeInfo>")
            EmbedQueryInLayout = ReportLayout

            'There is already an embedded query in this layout.
        ElseIf InStr(ReportLayout, "|///") > 0 Then
            Dim lngQueryLocation As Integer
            lngQueryLocation = InStr(ReportLayout, "|///")
            ' Mid starts at the "|", so the bar stays between the new query and the layout.
            EmbedQueryInLayout = Query & Mid(ReportLayout, lngQueryLocation)

            'There is no query in this layout
        Else
            EmbedQueryInLayout = ReportLayout
        End If

    End Function
    ''' <summary>
    ''' Returns two strings: element 0 is the query and element 1 is the layout starting at "///".
    ''' "Select a From t|/// &lt;X&gt;" has the bar at position 16, so the query is the first 15
    ''' characters and the layout starts at 17. The input must either start with "///" or contain
    ''' "|///"; otherwise the position is 0, Left gets -1 and raises an exception.
    ''' </summary>
    Public Function ExtractQueryFromLayout(ByVal ReportLayout As String) As String()

        Dim lngQueryLocation As Integer
        Dim strReport(1) As String  'Contains Query, Report Layout

        If Microsoft.VisualBasic.Left(ReportLayout, 3) = "///" Then
            'There is no query in this report layout.
            strReport(0) = ""
            strReport(1) = ReportLayout
        Else
            'Split the query from the report layout.
            lngQueryLocation = InStr(ReportLayout, "|///")
            ' A layout saved with an empty query, "|///...", gives an empty element 0 here, which
            ' OpenReport treats as having no query.
            strReport(0) = Microsoft.VisualBasic.Left(ReportLayout, lngQueryLocation - 1)
            strReport(1) = Mid(ReportLayout, lngQueryLocation + 1)
        End If

        ExtractQueryFromLayout = strReport

    End Function
    Private Sub AddCommandHandler()
        ' Registers a fresh handler with no panel, in addition to the cHandler registered in
        ' btnDesign_Click.
        frmDesign.DesignBarManager.RegisterCommandHandler(New CommandHandler(Nothing))
    End Sub
    ''' <summary>
    ''' Returns the server's text from a full exception dump, or the whole input when
    ''' ".SqlException" is not in it. The +15 skips the 13 characters of ".SQLEXCEPTION" and the ":
    ''' " that follows the type name. Example: "...SqlClient.SqlException: Invalid column name 'x'."
    ''' then a line end returns "Invalid column name 'x'." with its closing period. The search is
    ''' upper-cased, but Mid copies from the original, so casing survives. A period followed by the
    ''' dump's line end (Environment.NewLine, CRLF on Windows) must come after the start; otherwise
    ''' lngStop is 0, the length is negative and Mid raises an exception.
    ''' </summary>
    Public Shared Function ExtractSQLMessage(ByVal ExceptionMessage As String) As String

        Dim strStart As String
        Dim lngStart As Integer
        Dim lngStop As Integer
        Dim strResult As String = ""

        strStart = ".SQLEXCEPTION"
        If InStr(UCase(ExceptionMessage), strStart) > 0 Then
            lngStart = InStr(UCase(ExceptionMessage), strStart) + 15
            lngStop = InStr(lngStart, UCase(ExceptionMessage), "." & Environment.NewLine)
            strResult = Mid(ExceptionMessage, lngStart, lngStop - lngStart + 1)
        Else
            strResult = ExceptionMessage
        End If

        Return strResult

    End Function
    ''' <summary>
    ''' Replace is case-sensitive and matches one fixed "uid=...;" segment. A layout whose
    ''' connection string is written differently is returned unchanged, and a layout with no such
    ''' segment gets no password.
    ''' </summary>
    Public Shared Function UpdateConnectionString(ByVal strReport As String) As String
        'Change the database connection string to current server and login information.
        Return Replace(strReport, "uid=pdexpress;", "uid=" & SQLLoginID & ";pwd=" & SQLLoginPassword & ";")
    End Function
    ''' <summary>
    ''' Runs for each design panel as it loads. It hides the component tray, several commands, some
    ''' toolbox tools, and the report explorer, property grid and error list panels of the shared
    ''' frmDesign.
    ''' </summary>
    Public Shared Sub DesignMdiController_DesignPanelLoaded(ByVal sender As Object, ByVal e As DevExpress.XtraReports.UserDesigner.DesignerLoadedEventArgs)

        Dim designPanel As XRDesignPanel = CType(e.DesignerHost.GetService(GetType(XRDesignPanel)), XRDesignPanel)
        designPanel.ShowComponentTray = False

        'Disable unnecessary commands
        designPanel.SetCommandVisibility(ReportCommand.ShowHTMLViewTab, CommandVisibility.None)
        designPanel.SetCommandVisibility(ReportCommand.AddNewDataSource, CommandVisibility.None)
        designPanel.SetCommandVisibility(ReportCommand.ShowScriptsTab, CommandVisibility.None)

        designPanel.SetCommandVisibility(ReportCommand.SaveFileAs, CommandVisibility.None)
        designPanel.SetCommandVisibility(ReportCommand.SaveAll, CommandVisibility.None)
        designPanel.SetCommandVisibility(ReportCommand.Exit, CommandVisibility.None)
        designPanel.SetCommandVisibility(ReportCommand.ShowWindowInterface, CommandVisibility.None)
        designPanel.SetCommandVisibility(ReportCommand.ShowTabbedInterface, CommandVisibility.None)

        'Remove unnecessary tools from toolbox 
        Dim toolService As System.Drawing.Design.IToolboxService = DirectCast(e.DesignerHost.GetService(GetType(System.Drawing.Design.IToolboxService)), System.Drawing.Design.IToolboxService)
        RemoveUnusedTools(toolService)

        'Hide unused designer panels
        Dim PGPanel As DevExpress.XtraReports.UserDesigner.PropertyGridDockPanel
        Dim REPanel As DevExpress.XtraReports.UserDesigner.ReportExplorerDockPanel
        Dim ERPanel As DevExpress.XtraReports.UserDesigner.ErrorListDockPanel

        REPanel = frmDesign.DesignDockManager(DevExpress.XtraReports.UserDesigner.DesignDockPanelType.ReportExplorer)
        REPanel.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Hidden

        PGPanel = frmDesign.DesignDockManager(DevExpress.XtraReports.UserDesigner.DesignDockPanelType.PropertyGrid)
        PGPanel.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Hidden

        ERPanel = frmDesign.DesignDockManager(DevExpress.XtraReports.UserDesigner.DesignDockPanelType.ErrorList)
        ERPanel.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Hidden


    End Sub
    ''' <summary>
    ''' Removes tools by their upper-cased display name. The eleven names listed are removed; any
    ''' tool whose display text differs from these strings stays.
    ''' </summary>
    Public Shared Sub RemoveUnusedTools(ByRef ts As System.Drawing.Design.IToolboxService)
        Dim tools As System.Drawing.Design.ToolboxItemCollection = ts.GetToolboxItems
        Dim tool As System.Drawing.Design.ToolboxItem
        For Each tool In tools
            Select Case UCase(tool.DisplayName)
                Case "CHECK BOX", "RICH TEXT", "PANEL", "BAR CODE", "ZIP CODE", "CHART", "PIVOT GRID", "CROSS-BAND LINE", "CROSS-BAND BOX", "SUBREPORT", "PAGE BREAK"
                    ts.RemoveToolboxItem(tool)
                Case Else
                    'Do nothing
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Takes over new, open, save and close in the designer so reports are read from and written to
    ''' RPTH instead of files. The panel passed in is stored, but both places that create a handler
    ''' pass Nothing, and the work goes through the shared frmDesign.
    ''' </summary>
    Public Class CommandHandler
        Implements DevExpress.XtraReports.UserDesigner.ICommandHandler

        Private panel As DevExpress.XtraReports.UserDesigner.XRDesignPanel

        Sub New(ByVal panel As DevExpress.XtraReports.UserDesigner.XRDesignPanel)
            Me.panel = panel
        End Sub
        ''' <summary>
        ''' Commands outside CanHandleCommand return without setting handled, so the designer deals
        ''' with them itself. Every claimed command ends with handled = True, including Exit and
        ''' ShowPreviewTab, which have no branch of their own here.
        ''' </summary>
        Public Overridable Sub HandleCommand(ByVal command As DevExpress.XtraReports.UserDesigner.ReportCommand, ByVal args As Object(), ByRef handled As Boolean) Implements DevExpress.XtraReports.UserDesigner.ICommandHandler.HandleCommand
            If Not CanHandleCommand(command) Then
                Return
            End If
            If command = ReportCommand.SaveFile Then  ' custom save command
                SaveReport()
            End If
            If command = ReportCommand.NewReport Then
                NewReport()
            End If
            If command = ReportCommand.OpenFile Then
                OpenReport()
            End If
            If command = ReportCommand.Closing Then
                ' A changed report asks before saving and is disposed only after a Yes. A report
                ' that was only opened is disposed without asking, with errors ignored, and other
                ' states do nothing here.
                Select Case frmDesign.ActiveDesignPanel.ReportState
                    Case ReportState.Changed

                        Dim intAnswer As Integer
                        intAnswer = MsgBox("The report layout has changed. Do you want to save it?", MsgBoxStyle.YesNo, "Unsaved Changes")
                        ' Answering No neither saves nor disposes the report.
                        If intAnswer = MsgBoxResult.Yes Then
                            SaveReport()
                            frmDesign.ActiveDesignPanel.Report.Dispose()
                        End If

                    Case ReportState.Opened
                        Try
                            frmDesign.ActiveDesignPanel.Report.Dispose()
                        Catch
                        End Try
                End Select

                'Hide the close report button once all reports are closed.
                If frmDesign.DesignMdiController.XtraTabbedMdiManager.Pages.Count = 1 Then
                    frmDesign.DesignBarManager.Toolbar.ItemLinks(2).Visible = False
                End If

            End If
            handled = True
        End Sub

        ''' <summary>
        ''' Claims exactly six commands: NewReport, OpenFile, SaveFile, Exit, Closing and
        ''' ShowPreviewTab.
        ''' </summary>
        Public Overridable Function CanHandleCommand(ByVal command As DevExpress.XtraReports.UserDesigner.ReportCommand) As Boolean Implements DevExpress.XtraReports.UserDesigner.ICommandHandler.CanHandleCommand
            Dim canHandle As Boolean = False
            Select Case command
                Case ReportCommand.NewReport, _
                    ReportCommand.OpenFile, _
                    ReportCommand.SaveFile, _
                    ReportCommand.Exit, _
                    ReportCommand.Closing, _
                    ReportCommand.ShowPreviewTab
                    canHandle = True
            End Select
            Return canHandle
        End Function
        ''' <summary>
        ''' Lets the user pick a report, loads its stored layout and splits off the embedded query.
        ''' A report with no query goes to EditQuery instead. Otherwise the login is updated, the
        ''' query's data is filled into table "Query", and the report opens in a tab titled "Name
        ''' (ID)". Controls bound to columns the query no longer returns are then removed and listed
        ''' to the user.
        ''' </summary>
        Private Sub OpenReport()

            Dim cn As SqlConnection
            Dim da2 As SqlDataAdapter

            Dim sbFields As StringBuilder
            frmMain.SelectedReportID = "CANCEL"
            Dim frm As New frmReportList
            frm.ShowDialog()
            frm.Dispose()
            If frmMain.SelectedReportID = "CANCEL" Then Exit Sub

            Dim BArray As Byte()
            Dim lngFieldCount As Integer = 0
            Dim FieldListPanel As DevExpress.XtraReports.UserDesigner.FieldListDockPanel
            sbFields = New StringBuilder

            cn = New SqlConnection
            cn.ConnectionString = cnString
            cn.Open()

            Dim StrReport As String = ""
            Dim strSQL As String
            strSQL = "Select RPTHReportLayout, RPTHName From RPTH Where RPTHNumber = @RPTHNumber"

            ' Get the Data. The operation is aborted if an error occurs.
            Dim dt As DataTable = New DataTable("Query")
            da2 = New SqlDataAdapter(strSQL, cn)
            da2.SelectCommand.Parameters.AddWithValue("@RPTHNumber", frmMain.SelectedReportID)
            da2.Fill(dt)

            Dim LayoutRow As DataRow
            ' The ID comes from the list dialog; if no RPTH row has that number, Rows(0) throws.
            LayoutRow = dt.Rows(0)

            StrReport = LayoutRow("RPTHReportLayout").ToString

            Dim strQuery() As String
            strQuery = frmMain.ExtractQueryFromLayout(StrReport)
            StrReport = strQuery(1)
            ' An empty query part, from a layout starting "///" or "|///", leaves the report
            ' unopened and offers to enter a query.
            If Len(strQuery(0)) = 0 Then
                cn.Close()
                EditQuery()
                Exit Sub
            End If

            StrReport = frmMain.UpdateConnectionString(StrReport)
            BArray = System.Text.Encoding.UTF8.GetBytes(StrReport)
            Dim ms As New MemoryStream(BArray)
            Dim report As DevExpress.XtraReports.UI.XtraReport = DevExpress.XtraReports.UI.XtraReport.FromStream(ms, True)

            'Remove any unmatched fields from the data form band.
            Dim ControlsToRemove(1024) As DevExpress.XtraReports.UI.XRControl

            Try
                Dim da3 As SqlDataAdapter
                Dim myDataSet As New DataSet
                Dim ReportBand As DevExpress.XtraReports.UI.Band
                Dim CT As DevExpress.XtraReports.UI.XRControl
                Dim i, n As Integer
                Dim BandControls As DevExpress.XtraReports.UI.XRControlCollection

                Try
                    myDataSet.DataSetName = "PDExpress"
                    ' The stored query is run again, so a query naming a dropped column fails here
                    ' and lands in the Catch below.
                    da3 = New SqlDataAdapter(strQuery(0), cnString)
                    da3.Fill(myDataSet, "Query")
                    report.DataAdapter = da3
                    report.DataSource = myDataSet
                    report.DataMember = "Query"
                    frmDesign.DesignMdiController.OpenReport(report)
                    ' Tab title "Sales (42)" for ID 42. SaveReport reads the number back from the
                    ' last pair of parentheses.
                    frmDesign.DesignMdiController.XtraTabbedMdiManager.SelectedPage.Text = LayoutRow("RPTHName").ToString & " (" & frmMain.SelectedReportID & ")"
                    report.Bands(0).Visible = True
                    ' The query is kept in Tag so SaveReport can embed it again.
                    frmDesign.ActiveDesignPanel.Report.Tag = strQuery(0)

                    For Each ReportBand In frmDesign.ActiveDesignPanel.Report.Bands
                        If ReportBand.Controls.Count = 0 Then
                            'Do nothing, the band is empty
                        Else
                            'Remove errant field controls from the band
                            i = 0
                            BandControls = ReportBand.Controls
                            ' Controls are collected first and removed after the loop, so the
                            ' band's collection is not changed while it is being enumerated.
                            For Each CT In BandControls
                                'Determine if the column exists in the query
                                If Not ColumnInDataSet(myDataSet, CT) Then
                                    If IsCalculatedField(CT) Then
                                        'Do not remove the field, it is a calculated field.
                                    Else
                                        i += 1
                                        ControlsToRemove(i) = CT
                                    End If
                                End If
                            Next
                            If i > 0 Then
                                For n = 1 To i
                                    ReportBand.Controls.Remove(ControlsToRemove(n))
                                    If lngFieldCount > 0 Then sbFields.Append(", ")
                                    'Write each removed field to the string builder
                                    sbFields.Append(ControlsToRemove(n).DataBindings(0).DataMember)
                                    lngFieldCount += 1
                                Next
                            End If
                        End If
                    Next

                Catch exdb As Exception
                    'Dataset does not contain table or column name in layout.
                    Dim sbMessage As New StringBuilder
                    sbMessage.Append("The PDExpress database has changed since this report was designed." & vbCrLf & vbCrLf)
                    sbMessage.Append("Server Message:" & vbCrLf)
                    sbMessage.Append(frmMain.ExtractSQLMessage(exdb.ToString) & vbCrLf & vbCrLf)
                    sbMessage.Append("Do you want to edit the original query used to create this report?" & vbCrLf & vbCrLf)
                    Dim intEdit As Integer = MsgBox(sbMessage.ToString, MsgBoxStyle.YesNo, "Unable to Open Report")
                    If intEdit = MsgBoxResult.Yes Then
                        Dim dlg As New frmEditQuery
                        dlg.txtEditQuery.Text = strQuery(0)
                        dlg.ReportID = frmMain.SelectedReportID
                        dlg.ShowDialog()
                    End If
                    cn.Close()
                    Exit Sub
                End Try
            Finally

            End Try

            'Reset the field list due to the changed report layout and/or content.
            FieldListPanel = frmDesign.DesignDockManager(DevExpress.XtraReports.UserDesigner.DesignDockPanelType.FieldList)
            FieldListPanel.ExpandAll()
            frmDesign.DesignBarManager.Toolbar.ItemLinks(2).Visible = True

            ' The count and the list cover removals from every band, joined with ", ".
            If lngFieldCount > 0 Then
                MsgBox("(" & lngFieldCount & ") fields were automatically removed because they no longer exist in the datasource/query for this report." & vbCrLf & vbCrLf & sbFields.ToString, MsgBoxStyle.Information, "Fields Removed Automatically")
            End If

            cn.Close()

        End Sub
        ''' <summary>
        ''' Offers frmEditQuery with an empty query for the selected report ID; a No answer does
        ''' nothing more.
        ''' </summary>
        Private Sub EditQuery()
            Dim sb As New StringBuilder
            sb.Append("There is no datasource query for this report." & vbCrLf)
            sb.Append("Do you want to enter one now?" & vbCrLf & vbCrLf)
            Dim intEdit As Integer = MsgBox(sb.ToString, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Unable to Open Report")
            If intEdit = MsgBoxResult.Yes Then
                Dim dlg As New frmEditQuery
                dlg.txtEditQuery.Text = ""
                dlg.ReportID = frmMain.SelectedReportID
                dlg.ShowDialog()
            End If
        End Sub
        ''' <summary>
        ''' Splits a binding such as "Query.Total" at its first dot into "Query" and "Total". It
        ''' returns True when a calculated field on the active report has that DataMember and Name,
        ''' ignoring case. Bindings that are empty or have no dot give False.
        ''' </summary>
        Private Function IsCalculatedField(ByVal CT As DevExpress.XtraReports.UI.XRControl) As Boolean
            Dim DBTable As String
            Dim DBField As String
            Dim DBMember As String
            Dim Result As Boolean = False

            DBMember = CT.DataBindings(0).DataMember

            If Len(DBMember) = 0 Then Return False

            If InStr(DBMember, ".") = 0 Then Return False

            DBTable = Microsoft.VisualBasic.Left(DBMember, InStr(DBMember, ".") - 1)
            DBField = Mid(DBMember, InStr(DBMember, ".") + 1)

            For Each CF As DevExpress.XtraReports.UI.CalculatedField In frmDesign.ActiveDesignPanel.Report.CalculatedFields
                If CF.DataMember.ToUpper = DBTable.ToUpper And CF.Name.ToUpper = DBField.ToUpper Then
                    Result = True
                    Exit For
                End If
            Next
            Return Result
        End Function
        ''' <summary>
        ''' A control with no binding counts as present, so it is never removed. Otherwise Mid from
        ''' position 7 skips a 6-character prefix: "Query.StaffName" gives "StaffName", which is
        ''' compared without case against the columns of the dataset's first table.
        ''' </summary>
        Private Function ColumnInDataSet(ByVal DS As DataSet, ByVal CT As DevExpress.XtraReports.UI.XRControl) As Boolean
            Dim DBField As String
            Dim ActiveField As System.Data.DataColumn

            If CT.DataBindings.Count = 0 Then Return True

            DBField = Mid(CT.DataBindings(0).DataMember.ToString, 7)
            For Each ActiveField In DS.Tables(0).Columns
                If UCase(DBField) = UCase(ActiveField.ColumnName) Then Return True
            Next

            Return False

        End Function
        ''' <summary>
        ''' Asks frmSave how to save, serializes the active layout, and puts the query from Tag in
        ''' front of it. SAVE updates the report whose ID is in the tab title; SAVEAS inserts a new
        ''' row and retitles the tab with the new ID. In both cases the author is granted access.
        ''' </summary>
        Private Sub SaveReport()

            If frmDesign.DesignMdiController.XtraTabbedMdiManager.Pages.Count = 0 Then Exit Sub

            'Get Save Preferences
            frmMain.SaveType = "CANCEL"
            If frmDesign.DesignMdiController.XtraTabbedMdiManager.SelectedPage.Text = "New Report" Then
                frmMain.ReportName = "New Report"
            Else
                frmMain.ReportName = ""
            End If
            frmMain.SelectedReportID = ""
            Dim frm As New frmSave
            frm.ShowDialog()
            If frmMain.SaveType = "CANCEL" Then Exit Sub

            Dim NewStream As Stream
            Dim data As String
            Dim cmd As SqlCommand

            Dim strID As String = ""

            NewStream = New MemoryStream
            frmDesign.ActiveDesignPanel.Report.SaveLayout(NewStream)
            ' SaveLayout leaves the stream position at the end; without this Seek, ReadToEnd would
            ' return an empty string.
            NewStream.Seek(0, SeekOrigin.Begin)
            Dim reader As StreamReader
            reader = New StreamReader(NewStream, System.Text.Encoding.UTF8)
            data = reader.ReadToEnd
            ' Tag holds the query text set when the report was opened or created. With no Tag the
            ' query is empty and the stored text starts with "|///".
            data = frmMain.EmbedQueryInLayout(data, frmDesign.ActiveDesignPanel.Report.Tag)

            Dim cn As SqlConnection
            cn = New SqlConnection
            cn.ConnectionString = cnString
            cn.Open()

            cmd = New SqlCommand
            cmd.CommandType = CommandType.Text
            cmd.Connection = cn

            Select Case UCase(frmMain.SaveType)
                Case "SAVE"
                    Dim iLeft As Integer
                    Dim iRight As Integer
                    Dim iLen As Integer
                    ' For "Sales (42)", "(" is at 7 and ")" at 10, so iLeft is 8, iLen is 2 and
                    ' the ID is "42". A title without parentheses gives a length of -1, and Mid
                    ' raises an exception.
                    iLeft = InStrRev(frmDesign.DesignMdiController.XtraTabbedMdiManager.SelectedPage.Text, "(") + 1
                    iRight = InStrRev(frmDesign.DesignMdiController.XtraTabbedMdiManager.SelectedPage.Text, ")")
                    iLen = iRight - iLeft
                    strID = Mid(frmDesign.DesignMdiController.XtraTabbedMdiManager.SelectedPage.Text, iLeft, iLen)

                    ' Save file to SQL Server  
                    cmd.CommandText = "Update RPTH Set RPTHReportLayout = @RPTHFILE, RPTHDateUploaded = @RPTHDate Where RPTHNumber = @RPTHNumber"
                    Dim p4 As SqlParameter = New SqlParameter()

                    p4.ParameterName = "@RPTHFILE"
                    p4.SqlDbType = SqlDbType.Text
                    p4.Value = data
                    cmd.Parameters.Add(p4)

                    Dim p2 As SqlParameter = New SqlParameter()
                    p2.ParameterName = "@RPTHDATE"
                    p2.SqlDbType = SqlDbType.DateTime
                    p2.Value = Now()
                    cmd.Parameters.Add(p2)

                    cmd.Parameters.AddWithValue("@RPTHNumber", strID)

                    cmd.ExecuteNonQuery()

                    'Grant permissions to the report author.
                    GrantReportPermission(strID, startup.LoggedInStaffID, cmd)
                    frmDesign.DesignBarManager.StatusBar.ItemLinks(0).Caption = "Report: " & frmDesign.DesignMdiController.XtraTabbedMdiManager.SelectedPage.Text & " saved at " & Now.ToString


                Case "SAVEAS"
                    ' Save file to SQL Server  
                    cmd.CommandText = "Insert Into RPTH (RPTHName,RPTHDateUploaded,RPTHFileSize,RPTHReportLayout,RPTHFormat) Values (@RPTNAME,@RPTHDATE,@RPTHSIZE,@RPTHFILE,'A')"

                    Dim p1 As SqlParameter = New SqlParameter()

                    p1.ParameterName = "@RPTNAME"
                    p1.SqlDbType = SqlDbType.VarChar
                    p1.Value = frmMain.ReportName
                    cmd.Parameters.Add(p1)

                    Dim p2 As SqlParameter = New SqlParameter()
                    p2.ParameterName = "@RPTHDATE"
                    p2.SqlDbType = SqlDbType.DateTime
                    p2.Value = Now()
                    cmd.Parameters.Add(p2)

                    Dim p3 As SqlParameter = New SqlParameter
                    p3.ParameterName = "@RPTHSIZE"
                    p3.SqlDbType = SqlDbType.Int
                    ' The file size column is always stored as 0.
                    p3.Value = 0
                    cmd.Parameters.Add(p3)

                    Dim p4 As SqlParameter = New SqlParameter()

                    p4.ParameterName = "@RPTHFILE"
                    p4.SqlDbType = SqlDbType.Text
                    p4.Value = data
                    cmd.Parameters.Add(p4)

                    ' The insert hands back the RPTHNumber it gave the new report, taken as its ID.
                    cmd.CommandText &= "; Select SCOPE_IDENTITY()"
                    strID = CStr(cmd.ExecuteScalar())
                    'Grant permissions to the report author.
                    GrantReportPermission(strID, startup.LoggedInStaffID, cmd)
                    frmDesign.DesignMdiController.XtraTabbedMdiManager.SelectedPage.Text = frmMain.ReportName & " (" & strID & ")"
                    frmDesign.DesignBarManager.StatusBar.ItemLinks(0).Caption = "Report: " & frmMain.ReportName & " saved at " & Now.ToString

            End Select

            cmd = Nothing
            cn.Close()
            ' Marking the report Saved keeps Closing from asking again about the changes just
            ' stored.
            frmDesign.ActiveDesignPanel.ReportState = ReportState.Saved

        End Sub

        ''' <summary>
        ''' Inserts a SECR row for this staff member and report only when none exists, so saving the
        ''' same report again adds no duplicate. Both IDs have apostrophes doubled before they are
        ''' placed in the SQL literals.
        ''' </summary>
        Private Sub GrantReportPermission(ByVal ReportID As String, ByVal StaffID As String, ByVal cmd As SqlCommand)
            Dim intCount As Integer = 0
            Dim safeStaffID As String = Replace(StaffID, "'", "''")
            Dim safeReportID As String = Replace(ReportID, "'", "''")
            intCount = Common.GetCount("Select Count(*) From SECR Where SECRStaffID = '" & safeStaffID & "' AND SECRReportNumber = '" & safeReportID & "'", startup.cnString)
            If intCount = 0 Then
                cmd.CommandText = "Insert Into SECR (SECRStaffID, SECRReportNumber) Values ('" & safeStaffID & "','" & safeReportID & "')"
                cmd.ExecuteNonQuery()
            End If
        End Sub

        ''' <summary>
        ''' Opens the template layout in a new designer document, bound to the text and data of the
        ''' main form's current query, in the same way as btnDesign_Click. Without a SELECT that has
        ''' returned rows, it only explains that a query is needed.
        ''' </summary>
        Private Sub NewReport()

            If HasValidQuery() Then

                Dim cn As SqlConnection
                Dim da As SqlDataAdapter
                Dim da2 As SqlDataAdapter

                Dim BArray As Byte()
                cn = New SqlConnection
                cn.ConnectionString = cnString
                cn.Open()

                Dim StrReport As String = ""
                Dim strSQL As String

                strSQL = "Select RPTHReportLayout From RPTH Where RPTHFormat = 'T' AND RPTHName Like '$%'"

                ' Get the Data. The operation is aborted if an error occurs.
                Dim dt As DataTable = New DataTable("Query")
                da2 = New SqlDataAdapter(strSQL, cn)
                da2.Fill(dt)

                Dim LayoutRow As DataRow
                ' At least one template row must exist; Rows(0) on an empty table throws.
                LayoutRow = dt.Rows(0)

                Dim strQuery() As String
                strQuery = frmMain.ExtractQueryFromLayout(LayoutRow("RPTHReportLayout").ToString)
                StrReport = strQuery(1)
                StrReport = frmMain.UpdateConnectionString(StrReport)
                BArray = System.Text.Encoding.UTF8.GetBytes(StrReport)
                Dim ms As New MemoryStream(BArray)
                Dim report As DevExpress.XtraReports.UI.XtraReport = DevExpress.XtraReports.UI.XtraReport.FromStream(ms, True)
                Dim myDataSet As New DataSet
                myDataSet.DataSetName = "PDExpress"
                da = New SqlDataAdapter(frmMain.txtQuery.Text, cnString)
                report.DataAdapter = da
                da.Fill(myDataSet, "Query")
                report.DataSource = myDataSet
                ' DataMember "Query" points the report at the table the adapter just filled.
                report.DataMember = "Query"
                frmDesign.OpenReport(report)
                frmDesign.DesignMdiController.XtraTabbedMdiManager.Pages(frmDesign.DesignMdiController.XtraTabbedMdiManager.Pages.Count - 1).Text = "New Report"
                frmDesign.DesignBarManager.Toolbar.ItemLinks(2).Visible = True
                ' Tag is set after the report opens; SaveReport reads it only when a save is made.
                report.Tag = frmMain.txtQuery.Text

                Dim fd As DevExpress.XtraReports.UserDesigner.FieldListDockPanel = frmDesign.DesignDockManager(DevExpress.XtraReports.UserDesigner.DesignDockPanelType.FieldList)
                fd.ExpandAll()
                cn.Close()

            Else

                MsgBox("PDExpress reports use a query to obtain data from the database." & vbCrLf & vbCrLf & "Create and run a query in the Query Tool before creating a new report.", MsgBoxStyle.Information, "Unable to Create New Report")

            End If

        End Sub

    End Class

End Class
