Imports System.IO
Imports System.Text
Imports FarPoint.Win.Spread.CellType
Imports Telerik.WinControls
Imports Telerik.WinControls.Enumerations

''' <summary>
''' Drives a table import. The user picks a database table and fills or loads sheet 0 of the spread
''' control with rows whose column labels name table fields. Each cell is checked against a
''' per-table dictionary held in tblDictionary, and each row is then inserted or updated through SQL
''' text built for that row. Sheet 1 collects validation messages and sheet 2 the per-row import
''' outcome.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Table name taken from the dropdown. It is pasted into the insert, update and existence
    ''' queries, and compared case-insensitively with "STAFF" to apply the license limit.
    ''' </summary>
    Dim SelectedTable As String
    ''' <summary>
    ''' toolDelete_Click sets this to "CANCELLED" before showing the confirmation form and deletes
    ''' only when it reads "CONFIRMED" afterwards. Being Public, it can be written from outside this
    ''' class.
    ''' </summary>
    Public ConfirmationStatus As String = ""

    ''' <summary>
    ''' Errors in the current validation run. SetColumnError also uses it as the next row index on
    ''' the validation log sheet, so ValidateData resets it to zero before each run.
    ''' </summary>
    Dim TotalErrorCount As Long
    ''' <summary>
    ''' Errors on the row being validated. A row that ends with zero gets its plain row number back
    ''' in the row header, which clears an "(Error)" label left by an earlier run.
    ''' </summary>
    Dim RowErrorCount As Long
    Dim ColumnErrorCount As Long
    ''' <summary>
    ''' Location of the first error recorded by SetColumnError. Zero doubles as "nothing recorded
    ''' yet", and ValidateData resets FirstRowInError before each run.
    ''' </summary>
    Dim FirstRowInError As Long
    Dim FirstColInError As Long
    Dim IsMapped As Boolean
    ''' <summary>
    ''' Cancel flag shared by validation and import. The stop buttons set it and the loops check it
    ''' once per row; the loops call Application.DoEvents so the button click can be processed while
    ''' they run.
    ''' </summary>
    Dim StopProcess As Boolean
    ''' <summary>
    ''' Names of mapped identity or computed fields collected by ImportData. The array has slots 0
    ''' to 10, and NonUpdatableFieldCount is the next free slot, reset to zero at each import.
    ''' </summary>
    Dim NonUpdatableFields(10) As String
    Dim NonUpdatableFieldCount As Integer = 0
    ''' <summary>
    ''' Import tallies, reset at the start of ImportData and reported in the status bar when it
    ''' ends; VLItemsAdded is raised by AddValueListItem.
    ''' </summary>
    Dim RecsAdded As Long = 0
    Dim RecsSkipped As Long = 0
    Dim RecsUpdated As Long = 0
    Dim VLItemsAdded As Long = 0
    Dim LicenseKey As String = ""
    ''' <summary>
    ''' Staff row cap derived from the license key at load; ImportData refuses new Staff rows once
    ''' the current count reaches it.
    ''' </summary>
    Dim StaffLimit As Long = 0

    ''' <summary>
    ''' Closing this form ends the whole application, not just the window.
    ''' </summary>
    Private Sub frmMain_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Reads the license key from the DIST table first, so StaffLimit is set before any table can
    ''' be chosen. The three sheets are then prepared, the table list filled and the schema check
    ''' run.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        LicenseKey = Common.GetValue("Select DISTData From DIST Where DISTKey = 'LICENSEKEY'", cnString)
        StaffLimit = Common.GetStaffLimitFromLicenseKey(LicenseKey)

        SetupSheet(0)
        SetupSheet(1)
        SetupSheet(2)
        LoadTableList()
        CleanUpDB()

    End Sub

    ''' <summary>
    ''' Adds a default of 0 to the Staff table's STAFRequestFormID column when the schema catalog
    ''' shows no column of that name with a default. The count looks at that column name in any
    ''' table. Once a default exists the count is nonzero, so running at every start does not add a
    ''' second constraint.
    ''' </summary>
    Private Sub CleanUpDB()
        Dim RecCount As Integer = 0
        RecCount = Common.GetCount("Select COUNT(*) From INFORMATION_SCHEMA.COLUMNS Where COLUMN_NAME = 'STAFRequestFormID' AND COLUMN_DEFAULT Is Not Null", cnString)
        If RecCount = 0 Then
            Common.ExecSQLCommand("ALTER TABLE [dbo].[Staff] ADD  DEFAULT (0) FOR [STAFRequestFormID]", cnString)
        End If
    End Sub

    ''' <summary>
    ''' Returns the form to its starting state. Every sheet is reset and reformatted, the table
    ''' choice is cleared, and every action except choosing a table is disabled until DropDownClosed
    ''' enables Open and Delete again.
    ''' </summary>
    Private Sub toolNew_Click(sender As Object, e As System.EventArgs) Handles toolNew.Click
        fpsheet.Sheets(0).Reset()
        SetupSheet(0)
        fpsheet.Sheets(1).Reset()
        SetupSheet(1)
        fpsheet.Sheets(2).Reset()
        SetupSheet(2)
        toolTableList.SelectedIndex = -1

        toolValidate.Enabled = False
        toolImport.Enabled = False
        toolDelete.Enabled = False
        toolOpen.Enabled = False
        toolSave.Enabled = False

        lblStaffCount.Visible = False
        sbMessage.Text = ""
    End Sub

    ''' <summary>
    ''' Fills the table dropdown with the name of every base table (views excluded) in alphabetical
    ''' order. It reads INFORMATION_SCHEMA through a DataAdapter on a connection opened and closed
    ''' here.
    ''' </summary>
    Private Sub LoadTableList()

        Dim myDA As SqlClient.SqlDataAdapter
        Dim cn As SqlClient.SqlConnection
        Dim dr As DataRow

        Dim TableType As String = Common.GetAppSetting("ShowAllTables")
        Dim sb As StringBuilder = New StringBuilder
        sb.Append("Select * From INFORMATION_SCHEMA.Tables Where TABLE_TYPE = 'BASE TABLE' ")
        sb.Append(" Order By TABLE_NAME")

        cn = New SqlClient.SqlConnection
        cn.ConnectionString = CnString
        cn.Open()
        myDA = New SqlClient.SqlDataAdapter(sb.ToString, cn)
        Dim tblTables As DataTable = New DataTable("Tables")
        myDA.Fill(tblTables)

        If tblTables.Rows.Count > 0 Then
            For Each dr In tblTables.Rows
                toolTableList.Items.Add(dr("TABLE_Name").ToString)
            Next
        End If
        cn.Close()
    End Sub

    ''' <summary>
    ''' Formats one sheet. The tip, renderer and drag-drop settings belong to the whole spread
    ''' control and are reapplied on every call; the Select Case then names the sheet and labels its
    ''' columns. It finishes by activating sheet 0, so every caller ends up viewing the import data.
    ''' </summary>
    Private Sub SetupSheet(ByVal SheetIndex As Integer)

        fpsheet.SuspendLayout()

        fpsheet.AllowDragDrop = True
        fpsheet.CellNoteIndicatorVisible = True
        fpsheet.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Floating
        Dim appearance As FarPoint.Win.Spread.TipAppearance = New FarPoint.Win.Spread.TipAppearance
        appearance.BackColor = Color.LightYellow
        appearance.Font = New System.Drawing.Font("Arial", 10.0!)
        appearance.ForeColor = Color.Black
        fpsheet.TextTipAppearance = appearance
        ' Blank auto text hides the default lettered headers, so a column shows only the label set
        ' from the import file or the dictionary.
        fpsheet.Sheets(SheetIndex).ColumnHeaderAutoText = FarPoint.Win.Spread.HeaderAutoText.Blank
        fpsheet.Sheets(SheetIndex).ColumnHeader.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
        fpsheet.Sheets(SheetIndex).RowHeader.Columns(0).Width = 70
        Dim Renderer As New FarPoint.Win.Spread.EnhancedInterfaceRenderer
        Renderer.GrayAreaColor = Color.LightYellow
        fpsheet.InterfaceRenderer = Renderer

        Select Case SheetIndex

            Case 0      'Unformatted Data Sheet
                fpsheet.Sheets(SheetIndex).ColumnHeader.RowCount = 1
                fpsheet.Sheets(SheetIndex).ColumnHeaderAutoTextIndex = 1
                fpsheet.Sheets(SheetIndex).SheetName = "Import Data"

                ' Turning off word wrap keeps long field names on a single header line.
                Dim renderer1 As New FarPoint.Win.Spread.CellType.ColumnHeaderRenderer
                renderer1.WordWrap = False
                For Each c As FarPoint.Win.Spread.Column In fpsheet.Sheets(0).ColumnHeader.Columns
                    c.Renderer = renderer1
                Next

            ' SetColumnError fills columns 0 to 3 of this sheet. Only the first three get labels
            ' here; column 3 receives the 1-based sheet column.
            Case 1      'Validation Log Sheet
                fpsheet.Sheets(SheetIndex).SheetName = "Validation Log"
                fpsheet.Sheets(SheetIndex).Columns(0).Label = "Row"
                fpsheet.Sheets(SheetIndex).Columns(1).Label = "Field Name"
                fpsheet.Sheets(SheetIndex).Columns(1).Width = 120
                fpsheet.Sheets(SheetIndex).Columns(2).Label = "Validation Messages"
                fpsheet.Sheets(SheetIndex).Columns(2).Width = 640

            ' WriteImportLogEntry writes one message per import row in column 0, so one wide
            ' column is enough.
            Case 2      'Import Log Sheet
                fpsheet.Sheets(SheetIndex).SheetName = "Import Log"
                fpsheet.Sheets(SheetIndex).Columns(0).Label = "Import Log"
                fpsheet.Sheets(SheetIndex).Columns(0).Width = 820

        End Select

        fpsheet.ResumeLayout()
        fpsheet.ActiveSheetIndex = 0

    End Sub

    ''' <summary>
    ''' Fires when the dropdown closes; an empty Text means no table was chosen and nothing changes.
    ''' A chosen table rebuilds tblDictionary. Then, on an empty sheet, the columns are labelled
    ''' with its field names so data can be typed or pasted in; otherwise the data already on the
    ''' sheet is mapped to the new table.
    ''' </summary>
    Private Sub toolTableList_DropDownClosed(sender As Object, e As System.EventArgs) Handles toolTableList.DropDownClosed

        If Len(toolTableList.Text) > 0 Then

            fpsheet.SuspendLayout()
            SelectedTable = toolTableList.Text
            ' Staff gets a warning up front when its row count already meets the license cap; the
            ' cap itself is enforced row by row in ImportData.
            If UCase(SelectedTable) = "STAFF" Then
                Dim RecCount As Long = 0
                RecCount = Common.GetCount("Select count(*) From Staff ", cnString)
                If RecCount >= StaffLimit Then
                    MsgBox("Warning: Unable to add records to Staff table because this would exceed the limit allowed by your software license.", MsgBoxStyle.Information, "Unable to add Staff Records")
                End If
                lblStaffCount.Text = "Staff Records: " & RecCount
                lblStaffCount.Visible = True
            Else
                lblStaffCount.Visible = False
            End If

            ' Must run before SetColumnHeadings or MapData, both of which read the dictionary it
            ' rebuilds.
            CreateDictionary(SelectedTable)

            'Load Data
            If Not SheetHasData() Then
                toolOpen.Enabled = True
                toolValidate.Enabled = False
                toolImport.Enabled = False
                toolDelete.Enabled = True
                SetColumnHeadings()
            Else
                MapData()
            End If

            fpsheet.ResumeLayout()

        End If

    End Sub

    ''' <summary>
    ''' Judges the whole sheet by cell (0,0) alone. Data that starts in another cell counts as no
    ''' data, and any exception while reading the cell is also treated as no data.
    ''' </summary>
    Function SheetHasData() As Boolean
        'Check to see if Cell 0,0 contains a value
        Try
            If Len(fpsheet.Sheets(0).Cells(0, 0).Text) > 0 Then
                SheetHasData = True
            Else
                SheetHasData = False
            End If
        Catch
            SheetHasData = False
        End Try
    End Function
    ''' <summary>
    ''' Builds tblDictionary, one row per column of the table in ordinal order, holding type,
    ''' maximum length, key flags, identity and computed flags and any value list ID. MappedColumn
    ''' and SheetLocation start at '0' and are set by MapData. The ForeignKey placeholders are
    ''' filled by GetForeignKeyInfo, so that call must follow the Fill.
    ''' </summary>
    Private Sub CreateDictionary(ByVal TableName As String)

        Dim myDA As SqlClient.SqlDataAdapter
        Dim cn As SqlClient.SqlConnection

        'Create Dictionary Table
        Dim sb As StringBuilder = New StringBuilder
        sb.Append("Select COLUMN_NAME As FieldName, DATA_TYPE As DataType, CHARACTER_MAXIMUM_LENGTH As FieldLength, '0' As MappedColumn, '0' As SheetLocation,  ")
        ' Key flags rely on constraint naming. A column counts as a primary key only when a
        ' constraint on it is named with the prefix "PK_", and as a foreign key only with the
        ' prefix "FK_"; keys named any other way read as 0.
        sb.Append("(Select count(*) from INFORMATION_SCHEMA.constraint_column_usage ")
        sb.Append("Where table_name = cols.Table_Name AND LEFT(Constraint_Name,3) = 'PK_' AND COLUMN_NAME = cols.Column_Name) As IsPrimaryKey, ")
        sb.Append("(Select count(*) from INFORMATION_SCHEMA.constraint_column_usage ")
        sb.Append("Where table_name = cols.Table_Name AND LEFT(Constraint_Name,3) = 'FK_' AND COLUMN_NAME = cols.Column_Name) As IsForeignKey, ")
        sb.Append("(Select Constraint_Name from INFORMATION_SCHEMA.constraint_column_usage ")
        sb.Append("Where table_name = cols.Table_Name AND LEFT(Constraint_Name,3) = 'FK_' AND COLUMN_NAME = cols.Column_Name) As ForeignKeyConstraint, ")
        sb.Append("'0' As ForeignKeyElementCount, '' As ForeignKeyTable, '' As ForeignKeyField, ")
        ' COLUMNPROPERTY yields 1 or 0 for these flags; ValidateData, ImportData and the SQL
        ' builders compare them with 1.
        sb.Append("(columnproperty(object_id(table_name), column_name,'IsIdentity')) As IsIdentity, ")
        sb.Append("(columnproperty(object_id(table_name), column_name,'IsComputed')) As IsComputed, ")
        ' The value list ID comes from MFLT or UDEF, whichever holds a row for the same field
        ' name. With neither, the column is null, which later code reads as an empty string
        ' through ToString.
        sb.Append("(Select Top 1 MFLTValueList As VL From MFLT Where MFLTFieldName = cols.COLUMN_NAME ")
        sb.Append(" UNION Select Top 1 UDEFValueList VL FROM UDEF Where UDEFFieldName = cols.COLUMN_NAME ) As ValueList ")
        sb.Append("FROM INFORMATION_Schema.Columns As cols ")
        sb.Append("Where TABLE_NAME = '" & TableName & "' ")
        ' The exclusion text starts with "AND" or is a single space, so it slots between the WHERE
        ' clause and ORDER BY without breaking the statement.
        sb.Append(GetExcludedFieldList(TableName))
        sb.Append("Order By ORDINAL_POSITION")

        cn = New SqlClient.SqlConnection
        cn.ConnectionString = CnString
        cn.Open()
        myDA = New SqlClient.SqlDataAdapter(sb.ToString, cn)
        tblDictionary = New DataTable("Dictionary")
        myDA.Fill(tblDictionary)
        cn.Close()

        GetForeignKeyInfo()

    End Sub

    ''' <summary>
    ''' For each foreign key column, follows its constraint to the referenced unique constraint to
    ''' find the table and column the key points at. ForeignKeyElementCount gets the number of rows
    ''' returned, one per column of the referenced key, and only the first row's table and column
    ''' are stored. ValidateData looks values up in that table only when the count is 1.
    ''' </summary>
    Sub GetForeignKeyInfo()

        Dim dvFKeys As DataView = New DataView(tblDictionary, "IsForeignKey = '1'", "", DataViewRowState.CurrentRows)
        If dvFKeys.Count > 0 Then
            Dim cn As SqlClient.SqlConnection = New SqlClient.SqlConnection
            cn.ConnectionString = CnString
            cn.Open()
            ' All lookups share the one connection opened above, which is closed once after the
            ' loop.
            For Each drv As DataRowView In dvFKeys

                Dim sb As StringBuilder = New StringBuilder
                sb.Append("Select B.Table_name, C.Column_name from INFORMATION_Schema.Referential_Constraints As A ")
                sb.Append("Join Information_Schema.constraint_table_usage As B on A.Unique_constraint_name = b.constraint_name ")
                sb.Append("Join INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE As C on A.Unique_constraint_name = c.Constraint_Name ")
                sb.Append("Where A.Constraint_Name = '" & drv.Row("ForeignKeyConstraint").ToString & "'")
                Dim myDA As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(sb.ToString, cn)
                Dim FKDT As DataTable = New DataTable("Keys")
                myDA.Fill(FKDT)
                ' When the constraint yields no rows, the placeholders keep '0' and '', so
                ' ValidateData sends the field to type validation instead of a lookup.
                If FKDT.Rows.Count > 0 Then

                    Dim dr As DataRow = FKDT.Rows(0)
                    drv.BeginEdit()
                    drv.Row("ForeignKeyElementCount") = FKDT.Rows.Count
                    drv.Row("ForeignKeyTable") = dr("table_name").ToString
                    drv.Row("ForeignKeyField") = dr("column_name").ToString
                    drv.EndEdit()

                End If

            Next
            cn.Close()
        End If

    End Sub

    ''' <summary>
    ''' Returns an "AND COLUMN_Name Not in (...)" clause naming the table's columns that match the
    ''' patterns below, or a single space when none match; two matches give, for example, "AND
    ''' COLUMN_Name Not in ('Photo','RowLocked') ". Excluded columns never enter the dictionary, so
    ''' they cannot be mapped, validated or imported.
    ''' </summary>
    Function GetExcludedFieldList(ByVal TableName As String) As String

        Dim ExcludedFieldList As String = ""
        Dim FirstRec As Boolean = True

        Dim myDA As SqlClient.SqlDataAdapter
        Dim cn As SqlClient.SqlConnection

        Dim sb As StringBuilder = New StringBuilder
        sb.Append("Select COLUMN_NAME From INFORMATION_SCHEMA.Columns Where TABLE_NAME = '" & TableName & "' AND ")
        sb.Append("(COLUMN_Name Like '%Locked%' ")
        sb.Append("OR COLUMN_Name Like '%LockedBy%' ")
        sb.Append("OR COLUMN_Name Like 'Document' ")
        sb.Append("OR COLUMN_Name Like '%Rebuild%' ")
        sb.Append("OR COLUMN_Name Like '%RPTHReportFile%' ")
        sb.Append("OR COLUMN_Name Like '%STAFIsSecurityAdmin%' ")
        sb.Append("OR COLUMN_Name Like '%STAFIsMyPDCAdmin%' ")
        sb.Append("OR COLUMN_Name Like '%STAFIsWebAdmin%' ")
        sb.Append("OR COLUMN_Name Like '%STAFHas%' ")
        sb.Append("OR COLUMN_Name Like '%STAFMay%' ")
        sb.Append("OR COLUMN_Name Like '%STAFRestrict%' ")
        sb.Append("OR COLUMN_Name Like '%STAFunmask%' ")
        ' In LIKE the underscore matches any single character, so this pattern catches any name
        ' ending in "Encrypted" after at least one character. The encrypted columns are written by
        ' the SQL builders through STAFPIN and STAFSSN instead.
        sb.Append("OR COLUMN_Name Like '%_Encrypted' ")
        sb.Append("OR COLUMN_Name Like '%STAFRequestFormID%' ")
        sb.Append("OR COLUMN_Name Like 'Photo') ")
        sb.Append("Order By COLUMN_NAME")

        cn = New SqlClient.SqlConnection
        cn.ConnectionString = CnString
        cn.Open()
        myDA = New SqlClient.SqlDataAdapter(sb.ToString, cn)
        Dim dtFields As DataTable = New DataTable("Fields")
        myDA.Fill(dtFields)

        If dtFields.Rows.Count > 0 Then
            For Each dr As DataRow In dtFields.Rows
                ' The first name opens the list with its leading "AND ... Not in (" text, and each
                ' later name is appended after a comma; the closing parenthesis is added below.
                If FirstRec Then
                    ExcludedFieldList = "AND COLUMN_Name Not in ('" & dr("COLUMN_NAME").ToString & "'"
                    FirstRec = False
                Else
                    ExcludedFieldList = ExcludedFieldList & ",'" & dr("COLUMN_NAME").ToString & "'"
                End If
            Next
        End If

        If Len(ExcludedFieldList) = 0 Then
            GetExcludedFieldList = " "
        Else
            GetExcludedFieldList = ExcludedFieldList & ") "
        End If

        cn.Close()

    End Function

    ''' <summary>
    ''' Matches each sheet 0 column label to a dictionary FieldName. The first column carrying a
    ''' field's name marks that field mapped and stores the column index in SheetLocation. Unlabeled
    ''' columns, unknown names and later repeats of a mapped name are shaded gray: with labels
    ''' "A","X","A" and A a table field, column 0 maps A while columns 1 and 2 turn gray. Validation
    ''' stays disabled until every primary key field is mapped.
    ''' </summary>
    Private Sub MapData()

        fpsheet.SuspendLayout()

        ' Clearing first lets a remap after the labels or the table change start from nothing, so
        ' a field no longer on the sheet does not stay marked mapped.
        ClearFieldMappings()
        ClearColorCoding()
        Dim strFilter As String = ""
        Dim intCol As Integer = 0
        For intCol = 0 To fpsheet.Sheets(0).Columns.Count - 1
            If Len(fpsheet.Sheets(0).Columns(intCol).Label) > 0 Then
                strFilter = "FieldName = '" & fpsheet.Sheets(0).Columns(intCol).Label & "'"
                ' The FieldName filter returns at most one row, since a table has one column per
                ' name.
                Dim dv As DataView = New DataView(tblDictionary, strFilter, "", DataViewRowState.CurrentRows)
                If dv.Count > 0 Then
                    For Each drv As DataRowView In dv
                        If drv.Row("MappedColumn") = 1 Then
                            'Field already mapped to another column in the spreadsheet
                            fpsheet.Sheets(0).Columns(intCol).BackColor = Color.LightGray
                        Else
                            'Set as mapped
                            drv.BeginEdit()
                            drv.Row("MappedColumn") = 1
                            drv.Row("SheetLocation") = intCol
                            drv.EndEdit()
                            fpsheet.Sheets(0).Columns(intCol).BackColor = Color.White
                        End If
                    Next
                Else
                    'Field not mapped
                    fpsheet.Sheets(0).Columns(intCol).BackColor = Color.LightGray
                End If
            Else
                'Column Label Not Supplied
                fpsheet.Sheets(0).Columns(intCol).BackColor = Color.LightGray
            End If
        Next

        'Check that all key fields have been mapped
        Dim dvkey As DataView = New DataView(tblDictionary, "IsPrimaryKey = '1' and MappedColumn = '0'", "", DataViewRowState.CurrentRows)
        ' Only mapped primary keys can enter the WHERE clause built by CreateFilter, so a missing
        ' key leaves validation, and with it import, unavailable.
        If dvkey.Count > 0 Then
            Dim sb As StringBuilder = New StringBuilder
            sb.Append("The following key field(s) are not present in the import data:" & vbNewLine & vbNewLine)
            For Each drv As DataRowView In dvkey
                sb.Append(drv.Row("FieldName").ToString & vbNewLine)
            Next
            MsgBox(sb.ToString, MsgBoxStyle.OkOnly, "Key Field(s) Missing")
            toolValidate.Enabled = False
        Else
            toolValidate.Enabled = True
        End If

        fpsheet.ResumeLayout()

    End Sub
    ''' <summary>
    ''' Resets MappedColumn on every row. SheetLocation keeps its old value, so readers must check
    ''' MappedColumn before trusting it.
    ''' </summary>
    Private Sub ClearFieldMappings()
        For Each dr As DataRow In tblDictionary.Rows
            dr("MappedColumn") = 0
        Next
    End Sub
    ''' <summary>
    ''' Resets only the active sheet's default background; MapData recolors each column afterwards.
    ''' </summary>
    Private Sub ClearColorCoding()
        fpsheet.ActiveSheet.DefaultStyle.BackColor = Color.White
    End Sub
    ''' <summary>
    ''' Labels sheet 0 columns with dictionary field names in ordinal order, so column i receives
    ''' field i. It then sizes every column to its preferred width plus 40 and enables sorting and
    ''' filtering on it.
    ''' </summary>
    Private Sub SetColumnHeadings()
        Dim i As Integer = 0
        For Each dr As DataRow In tblDictionary.Rows
            fpsheet.Sheets(0).Columns(i).Label = dr("FieldName").ToString
            i = i + 1
        Next
        Dim Renderer As New FarPoint.Win.Spread.CellType.ColumnHeaderRenderer
        Renderer.WordWrap = False
        For Each c As FarPoint.Win.Spread.Column In fpsheet.Sheets(0).ColumnHeader.Columns
            c.Renderer = Renderer
        Next
        fpsheet.Sheets(0).DataAutoSizeColumns = False
        For Each col As FarPoint.Win.Spread.Column In fpsheet.Sheets(0).Columns
            col.Width = fpsheet.Sheets(0).GetPreferredColumnWidth(col.Index, False) + 40
            col.AllowAutoSort = True
            col.AllowAutoFilter = True
        Next
    End Sub

    ''' <summary>
    ''' Asks before overwriting data already on the sheet, then loads a file. A successful load is
    ''' mapped and enables Save, while Import stays disabled until a new validation run.
    ''' SetupSheet(0) runs last to reapply the sheet name and header settings after the load.
    ''' </summary>
    Private Sub toolOpen_Click(sender As Object, e As System.EventArgs) Handles toolOpen.Click
        If SheetHasData() Then
            Dim Result As Integer = MsgBox("Opening a new data file will overwrite the contents of this worksheet." & vbNewLine & "Do you want to continue?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, "Confirmation")
            If Result = MsgBoxResult.Cancel Then Exit Sub
        End If
        LoadImportData()
        If SheetHasData() Then
            MapData()
            toolImport.Enabled = False
            toolSave.Enabled = True
        End If
        SetupSheet(0)
    End Sub

    ''' <summary>
    ''' Picks a .txt file and checks that it holds at least one tab. It then removes every
    ''' apostrophe and double quote, writes that text back over the chosen file, and loads it into
    ''' sheet 0 with the first line as column labels. A cancelled dialog returns an empty name and
    ''' leaves the sheet untouched.
    ''' </summary>
    Private Sub LoadImportData()
        dlgOpen.FileName = ""
        dlgOpen.Title = "Select Import File"
        dlgOpen.Filter = "Text File (Tab Delimited) | *.txt"
        dlgOpen.ShowDialog()
        Dim FileName As String = dlgOpen.FileName
        If Len(FileName) = 0 Then Exit Sub

        ' Only the last three characters are tested, case-insensitively, so "DATA.TXT" passes.
        If LCase(Strings.Right(FileName, 3)) <> "txt" Then
            MsgBox("The selected file does not have a .txt extension.", MsgBoxStyle.Information, "Unrecognized File Type")
            Exit Sub
        End If

        If Not IsTabDelimitedFile(FileName) Then
            MsgBox("The data file does not appear to be in tab-delimited format.", MsgBoxStyle.Information, "Unrecognized File Format")
            Exit Sub
        End If

        Dim sr As StreamReader = New StreamReader(FileName)
        Dim fileContents As String = sr.ReadToEnd
        sr.Close()
        ' The stripped text replaces the original file on disk and the sheet loads the rewritten
        ' copy, so no cell loaded here holds an apostrophe or a double quote.
        fileContents = Replace(fileContents, "'", "")
        fileContents = Replace(fileContents, """", "")

        Dim sw As StreamWriter = New StreamWriter(FileName, False)
        sw.Write(fileContents)
        sw.Close()

        ' Rows split on CRLF and cells on tabs; the header row becomes the custom column labels
        ' that MapData matches against field names.
        fpsheet.Sheets(0).LoadTextFile(FileName, True, FarPoint.Win.Spread.Model.IncludeHeaders.ColumnHeadersCustomOnly, vbCrLf, vbTab, "")
        ' Trims the sheet to the last row with text in column 0 and the last labeled column,
        ' dropping trailing empty rows and columns. The row count must be set here because
        ' validation and import use it as their loop bound.
        fpsheet.Sheets(0).RowCount = GetRowCount()
        fpsheet.Sheets(0).ColumnCount = GetColCount()

    End Sub

    ''' <summary>
    ''' True when a tab appears anywhere in the file; one tab in any line is enough, and the whole
    ''' file is read to find it.
    ''' </summary>
    Private Function IsTabDelimitedFile(ByVal FileName As String) As Boolean

        Dim fileContents As String
        Dim TabDelimited As Boolean = True
        Dim sr As StreamReader = New StreamReader(FileName)
        fileContents = sr.ReadToEnd
        sr.Close()

        'Check for tabs in file
        If InStr(fileContents, vbTab) = 0 Then TabDelimited = False

        Return TabDelimited

    End Function

    ''' <summary>
    ''' True when the file holds an apostrophe or a double quote anywhere.
    ''' </summary>
    Private Function ImportFileHasSpecialCharacters(ByVal FileName As String) As Boolean

        Dim fileContents As String
        Dim HasSpecialCharacters As Boolean = False
        Dim sr As StreamReader = New StreamReader(FileName)
        fileContents = sr.ReadToEnd
        sr.Close()

        'Check for apostrophes in file
        If InStr(fileContents, "'") > 0 Then HasSpecialCharacters = True

        'Check for Quotations in file
        If InStr(fileContents, """") > 0 Then HasSpecialCharacters = True

        Return HasSpecialCharacters

    End Function
    ''' <summary>
    ''' Returns the index of the last labeled column plus one, so gaps inside still count: labels at
    ''' columns 0, 1 and 3 give 4. No labels gives 0.
    ''' </summary>
    Private Function GetColCount() As Long
        Dim intCount As Long = 0
        For i As Integer = 0 To fpsheet.Sheets(0).ColumnCount - 1
            If Len(fpsheet.Sheets(0).Columns(i).Label) > 0 Then intCount = i + 1
        Next
        Return intCount
    End Function
    ''' <summary>
    ''' Returns the index of the last row whose column 0 has text plus one, so blank rows before it
    ''' still count: text in rows 0, 1 and 4 gives 5. An empty column 0 gives 0.
    ''' </summary>
    Private Function GetRowCount() As Long
        Dim intCount As Long
        For i As Integer = 0 To fpsheet.Sheets(0).RowCount - 1
            If Len(fpsheet.Sheets(0).Cells(i, 0).Text) > 0 Then intCount = i + 1
        Next
        Return intCount
    End Function

    ''' <summary>
    ''' Writes sheet 0 back as tab-delimited text with its column labels as the first line. This is
    ''' the layout LoadImportData reads, so a saved file can be reopened and mapped again.
    ''' </summary>
    Private Sub toolSave_Click(sender As Object, e As System.EventArgs) Handles toolSave.Click
        dlgSave.FileName = ""
        dlgSave.Title = "Select Import File"
        dlgSave.Filter = "Text File (Tab Delimited) | *.txt"
        dlgSave.ShowDialog()
        Dim FileName As String = dlgSave.FileName
        If Len(FileName) = 0 Then Exit Sub

        If LCase(Strings.Right(FileName, 3)) <> "txt" Then
            MsgBox("The selected file does not have a .txt extension.", MsgBoxStyle.Information, "Unrecognized File Type")
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor
        fpsheet.Sheets(0).SaveTextFile(FileName, True, FarPoint.Win.Spread.Model.IncludeHeaders.ColumnHeadersCustomOnly, vbCrLf, vbTab, "")
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Checks every cell of a mapped column against the dictionary. Errors go into cell notes, cell
    ''' colors, the row header and the log on sheet 1 through SetColumnError; ImportData later uses
    ''' the "(Error)" header label to skip a row. Import is enabled after any run that was not
    ''' stopped, even with errors, because erroneous rows are skipped there.
    ''' </summary>
    Private Sub ValidateData()

        'Set form for validation
        fpsheet.SuspendLayout()

        'Reset sheets 1 and 2
        fpsheet.Sheets(1).Reset()
        ' Both log sheets start with one row per data row; SetColumnError and WriteImportLogEntry
        ' grow them by 50 rows when that runs out.
        SetupSheet(1)
        fpsheet.Sheets(1).RowCount = GetRowCount()
        fpsheet.Sheets(2).Reset()
        SetupSheet(2)
        fpsheet.Sheets(2).RowCount = GetRowCount()
        StopProcess = False
        toolStopValidation.Visible = True
        toolStopValidation.Enabled = True
        toolStopValidation.Text = "Stop Validation"
        toolValidate.Visible = False
        sbProgress.Visible = True
        sbProgress.Maximum = fpsheet.Sheets(0).RowCount
        sbMessage.Text = ""

        'Variables
        TotalErrorCount = 0
        FirstRowInError = 0
        Dim currentRow As Long

        'Step thru each row in worksheet
        For intRow As Integer = 0 To fpsheet.Sheets(0).RowCount - 1

            ' Yielding every tenth row keeps the window responsive and lets a Stop Validation
            ' click set StopProcess, which the next row then sees.
            If intRow Mod 10 = 0 Then Application.DoEvents()

            ' After a stop the loop keeps running to the end but does no work on the remaining
            ' rows.
            If StopProcess = False Then

                currentRow = intRow
                RowErrorCount = 0
                sbProgress.Value = intRow
                sbMessage.Text = "Validating row " & Format((intRow + 1), "000000") & " of " & Format(fpsheet.Sheets(0).RowCount, "000000") & " rows."

                'Step thru each column in worksheeet
                Dim CurrValue As Object
                Dim CurrColumn As String
                For intCurrentColumn As Integer = 0 To fpsheet.Sheets(0).ColumnCount - 1

                    ColumnErrorCount = 0

                    CurrColumn = fpsheet.Sheets(0).Columns(intCurrentColumn).Label
                    CurrValue = fpsheet.Sheets(0).GetText(intRow, intCurrentColumn)

                    ' Only mapped fields are checked; cells whose column label matches no mapped
                    ' field are passed over.
                    Dim strFilter As String = "FieldName = '" & CurrColumn & "' AND MappedColumn = '1'"
                    Dim dv As DataView = New DataView(tblDictionary, strFilter, "", DataViewRowState.CurrentRows)
                    If dv.Count > 0 Then
                        ' 1. SET FIELD DEFINITION
                        Dim drv As DataRowView = dv(0)
                        'Remove error color coding for this field (indicating that this validation is being re-run after corrections have been made)
                        fpsheet.Sheets(0).Cells(intRow, intCurrentColumn).Note = ""
                        fpsheet.Sheets(0).SetNote(intRow, intCurrentColumn, "")
                        fpsheet.Sheets(0).Cells(intRow, intCurrentColumn).BackColor = Color.Empty

                        ' An empty cell is an error only for a non-identity primary key or for a
                        ' foreign key; any other empty cell passes with no further checks.
                        If Len(CurrValue) = 0 Then
                            'VALIDATE FOR REQUIRED FIELDS
                            'PRIMARY KEY FIELDS ARE ALWAYS REQUIRED
                            'FOREIGN KEY FIELDS ARE REQUIRED TO PRESERVE DATA INTEGRITY FOR FUTURE UPDATES
                            If drv.Row("IsPrimaryKey") = 1 Then
                                'Key fields are always required
                                If drv.Row("IsIdentity") = 1 Then
                                    'This field provides a unique identifier (value auto incremented). OK to leave value as null.
                                Else
                                    SetColumnError("[" & CurrColumn & "] is required because it is the primary key to this record.", intRow, intCurrentColumn, CurrColumn, Color.MistyRose)
                                End If
                            ElseIf drv.Row("IsForeignKey") = 1 Then
                                'Foreign key fields are required in case of future update to this record.
                                SetColumnError("[" & CurrColumn & "] is required because it is a foreign key to a related record.", intRow, intCurrentColumn, CurrColumn, Color.MistyRose)
                            End If
                        Else
                            ' A foreign key that refers to a single column is looked up in the
                            ' referenced table and, when found, gets no type check. Keys referring
                            ' to several columns, or whose reference was not found, fall back to
                            ' type checks.
                            If drv.Row("IsForeignKey") = 1 Then
                                If drv.Row("ForeignKeyElementCount") = 1 Then
                                    If Not IsValidForeignKey(drv, CurrValue) Then
                                        SetColumnError("[" & CurrValue & "] is not a valid value in the " & drv.Row("ForeignKeyTable").ToString & " table.", intRow, intCurrentColumn, CurrColumn, Color.MistyRose)
                                    End If
                                Else
                                    'Not enough information supplied to validate fields with complex join conditions.
                                    ValidateByType(drv, CurrColumn, CurrValue, intRow, intCurrentColumn)
                                End If
                            Else
                                ' For a field tied to a value list, an unknown value is an error
                                ' unless Update Value Lists is checked. In that case the cell is
                                ' shaded cyan with a note, and AddValueListItem adds the value
                                ' during the import. A value already on the list still goes
                                ' through the type checks.
                                If Len(drv.Row("ValueList").ToString) > 0 Then
                                    If Not IsValidValueListItem(drv, CurrValue) Then
                                        'Is the option for updating value lists checked?
                                        If chkUpdateValuelists.Checked Then
                                            'Add new values to value list
                                            fpsheet.Sheets(0).Cells(intRow, intCurrentColumn).BackColor = Color.LightCyan
                                            ' This note is informational: the cell adds nothing to
                                            ' any error count, sets no "(Error)" label, and does
                                            ' not make ImportData skip the row.
                                            fpsheet.Sheets(0).Cells(intRow, intCurrentColumn).Note = "[" & CurrValue & "] will be added to the [" & GetValueListName(drv.Row("ValueList").ToString) & "] Value List during the import."
                                        Else
                                            SetColumnError("[" & CurrValue & "] is not a valid value in the [" & GetValueListName(drv.Row("ValueList").ToString) & "] Value List.", intRow, intCurrentColumn, CurrColumn, Color.MistyRose)
                                        End If
                                    Else
                                        ValidateByType(drv, CurrColumn, CurrValue, intRow, intCurrentColumn)
                                    End If
                                Else
                                    'Not a foreign key and no value list
                                    ValidateByType(drv, CurrColumn, CurrValue, intRow, intCurrentColumn)
                                End If
                            End If
                        End If

                    End If

                Next

                ' A clean row gets its plain 1-based number back, overwriting an "(Error)" label
                ' from an earlier run.
                If RowErrorCount <= 0 Then
                    fpsheet.Sheets(0).RowHeader.Rows(intRow).Label = intRow + 1
                End If
            End If

        Next

        ' currentRow is the zero-based index of the last row processed before the stop.
        If StopProcess = True Then
            sbMessage.Text = "Validation stopped at row: [" & currentRow & "]. [" & TotalErrorCount & "] errors encountered."
        Else
            If TotalErrorCount = 0 Then
                toolImport.Enabled = True
                sbMessage.Text = "Validation complete. No errors found."
            Else
                toolImport.Enabled = True
                sbMessage.Text = "Validation complete. [" & TotalErrorCount & "] errors found."
            End If
        End If

        sbProgress.Visible = False
        toolStopValidation.Visible = False
        toolValidate.Visible = True

        'Set spreadsheet off for validation
        fpsheet.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Returns the VALH name for a value list ID, used only in messages. ExecuteScalar gives
    ''' Nothing when no header row matches, and the message then shows an empty name.
    ''' </summary>
    Private Function GetValueListName(ByVal VLID As String) As String
        Dim cn As New SqlClient.SqlConnection
        cn.ConnectionString = cnString
        cn.Open()
        Dim cmd As New SqlClient.SqlCommand
        cmd.CommandType = CommandType.Text
        cmd.Connection = cn
        cmd.CommandText = "Select VALHName From VALH where VALHListID = @ListID"
        cmd.Parameters.AddWithValue("@ListID", VLID)
        Dim ListName As String = cmd.ExecuteScalar()
        cn.Close()
        Return ListName
    End Function

    ''' <summary>
    ''' True when VALD holds at least one row with this list ID and key. Each call opens and closes
    ''' its own connection, so validation makes one query per checked cell.
    ''' </summary>
    Private Function IsValidValueListItem(ByVal drv As DataRowView, ByVal FieldData As String) As Boolean
        Dim IsValidItem As Boolean = False
        Dim Recs As Integer = 0
        Dim sb As StringBuilder = New StringBuilder
        sb.Append("Select count(*) From VALD ")
        sb.Append("Where VALDListID = @ListID AND VALDKey = @FieldData")
        Dim cn As SqlClient.SqlConnection = New SqlClient.SqlConnection
        cn.ConnectionString = cnString
        cn.Open()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
        cmd.CommandType = CommandType.Text
        cmd.Connection = cn
        cmd.CommandText = sb.ToString
        cmd.Parameters.AddWithValue("@ListID", drv.Row("ValueList").ToString)
        cmd.Parameters.AddWithValue("@FieldData", FieldData)
        Recs = CInt(cmd.ExecuteScalar)
        If Recs = 0 Then
            IsValidItem = False
        Else
            IsValidItem = True
        End If
        cn.Close()
        Return IsValidItem
    End Function

    ''' <summary>
    ''' True when the referenced table holds at least one row whose referenced column equals the
    ''' value. The table and column names come from the dictionary built by GetForeignKeyInfo, while
    ''' the value travels as a parameter.
    ''' </summary>
    Private Function IsValidForeignKey(ByVal drv As DataRowView, ByVal FieldData As String) As Boolean
        Dim IsValidItem As Boolean = False
        Dim Recs As Integer = 0
        Dim sb As StringBuilder = New StringBuilder
        sb.Append("Select count(*) From " & drv.Row("ForeignKeyTable").ToString)
        sb.Append(" Where " & drv.Row("ForeignKeyField").ToString & " = @FieldData")
        Dim cn As SqlClient.SqlConnection = New SqlClient.SqlConnection
        cn.ConnectionString = cnString
        cn.Open()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
        cmd.CommandType = CommandType.Text
        cmd.Connection = cn
        cmd.CommandText = sb.ToString
        cmd.Parameters.AddWithValue("@FieldData", FieldData)
        Recs = CInt(cmd.ExecuteScalar)
        If Recs = 0 Then
            IsValidItem = False
        Else
            IsValidItem = True
        End If
        cn.Close()
        Return IsValidItem
    End Function

    ''' <summary>
    ''' Checks a value against its SQL type name. "&lt;DELETE&gt;" skips every check because the SQL
    ''' builders turn it into an empty, zero or null value. Each branch stops at its first error, so
    ''' one call records at most one message, and types not listed, such as INT or BIT, get no check
    ''' here.
    ''' </summary>
    Private Sub ValidateByType(ByVal drv As DataRowView, ByVal fldname As String, ByVal Data As Object, ByVal Row As Integer, ByVal Col As Integer)

        'Check that value complies with the data type assigned to the field
        If UCase(Data) = "<DELETE>" Then Exit Sub

        Select Case UCase(drv("DataType").ToString)

            ' TEXT and VARCHAR refuse apostrophes. Cells loaded through LoadImportData cannot hold
            ' one, since it strips them from the file.
            Case "TEXT"
                ' value cannot contain single quotes which need to be escaped in sql command
                If InStr(1, Data, "'") > 0 Then
                    SetColumnError("[" & fldname & "] contains a single quotation mark which is not permitted in a text field.", Row, Col, fldname, Color.MistyRose)
                    Exit Sub
                End If

            Case "DATETIME"
                If Not IsDate(Data) Then
                    SetColumnError("[" & fldname & "] is not recognized as a valid date.", Row, Col, fldname, Color.MistyRose)
                End If

            ' Spaces are refused before IsNumeric runs, so "1 000" gets the space message rather
            ' than the numeric one.
            Case "MONEY"
                If InStr(1, Data, " ") > 0 Then
                    SetColumnError("[" & fldname & "] contains one or more spaces which may not be imported in to a numeric field.", Row, Col, fldname, Color.MistyRose)
                    Exit Sub
                End If
                If Not IsNumeric(Data) Then
                    SetColumnError("[" & fldname & "] is not recognized as a numeric value.", Row, Col, fldname, Color.MistyRose)
                End If

            ' VARCHAR values must fit CHARACTER_MAXIMUM_LENGTH from the dictionary: with a limit
            ' of 10, an 11-character value fails and no later check runs. The remaining tests
            ' depend on the field name and run in order, and the first failure ends the call.
            Case "VARCHAR"

                'Check Field Length
                If Len(Data) > drv("FieldLength") Then
                    SetColumnError("[" & fldname & "] exceeds the maximum length of [" & drv("FieldLength") & "].", Row, Col, fldname, Color.MistyRose)
                    Exit Sub
                End If

                ' value cannot contain single quotes which need to be escaped in sql command
                If InStr(1, Data, "'") > 0 Then
                    SetColumnError("[" & fldname & "] contains a single quotation mark which is not permitted in a text field.", Row, Col, fldname, Color.MistyRose)
                    Exit Sub
                End If

                ' Field names are matched by substring, so any column whose name contains "Phone"
                ' or "Fax" gets these rules. A name containing both "Phone" and "Zip" would get
                ' both sets in turn.
                If InStr(1, fldname, "Phone") > 0 Or InStr(1, fldname, "Fax") > 0 Then
                    'Check if phone number contains valid characters
                    If Common.ContainsSpacesOrSpecialCharacters(Data, True) Then
                        SetColumnError("[" & fldname & "] contains spaces or special characters which are not permitted in a Phone Number field.", Row, Col, fldname, Color.MistyRose)
                        Exit Sub
                    End If
                    ' The dash test comes after the general character test, so it reports only
                    ' when Common.ContainsSpacesOrSpecialCharacters let the dash through.
                    If InStr(1, Data, "-") > 0 Then
                        SetColumnError("[" & fldname & "] contains dashes which are not permitted in a Phone Number field.", Row, Col, fldname, Color.MistyRose)
                        Exit Sub
                    End If
                End If

                If InStr(1, fldname, "Zip") > 0 Then

                    'Check if zip code contains valid characters
                    If Common.ContainsSpacesOrSpecialCharacters(Data, True) Then
                        SetColumnError("[" & fldname & "] contains spaces or special characters which are not permitted in a Zip Code field.", Row, Col, fldname, Color.MistyRose)
                        Exit Sub
                    End If
                    If InStr(1, Data, "-") > 0 Then
                        SetColumnError("[" & fldname & "] contains dashes which are not permitted in a Zip Code field.", Row, Col, fldname, Color.MistyRose)
                        Exit Sub
                    End If

                End If

                If InStr(1, fldname, "SSN") > 0 Then

                    'Check if SSN contains valid characters
                    If Common.ContainsSpacesOrSpecialCharacters(Data, True) Then
                        SetColumnError("[" & fldname & "] contains spaces or special characters which are not permitted in a Social Security Number field.", Row, Col, fldname, Color.MistyRose)
                        Exit Sub
                    End If
                    If InStr(1, Data, "-") > 0 Then
                        SetColumnError("[" & fldname & "] contains dashes which are not permitted in a Social Security Number field.", Row, Col, fldname, Color.MistyRose)
                        Exit Sub
                    End If

                End If

                'If the field is identified as a primary key, verify that it does not contain spaces or special characters
                'Exceptions listed below reference only composite key fields and as such are exempted from this check
                If drv("IsPrimaryKey") = 1 AndAlso Len(drv.Row("ValueList").ToString) = 0 Then
                    ' Keys tied to a value list skip this test, since their allowed values come
                    ' from the list.
                    If Common.ContainsSpacesOrSpecialCharacters(Data, True) Then
                        ' The listed fields are compared in upper case, so the exemption does not
                        ' depend on how the column name is cased.
                        If UCase(fldname) = "FACLFACILITYID" Or
                            UCase(fldname) = "ROOMFACILITYID" Or
                            UCase(fldname) = "ROOMID" Or
                            UCase(fldname) = "GRPHGROUPID" Or
                            UCase(fldname) = "GRPDGROUPID" Or
                            UCase(fldname) = "SECTSECTIONID" Or
                            UCase(fldname) = "SESSSECTIONID" Or
                            UCase(fldname) = "REGNSECTIONID" Then
                            'fields exempt from testing for a composite key.
                        Else
                            SetColumnError("[" & fldname & "] contains spaces or special characters which are not permitted in a key field.", Row, Col, fldname, Color.MistyRose)
                            Exit Sub
                        End If
                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Records one error. The three counters move together; the message is appended to the cell
    ''' note, so several errors on one cell accumulate; the cell takes the given color; and the row
    ''' header gets "(Error)", which ImportData reads to skip the row. The log entry goes to sheet 1
    ''' at index TotalErrorCount - 1.
    ''' </summary>
    Private Sub SetColumnError(ByVal msg As String, ByVal Row As Integer, ByVal Col As Integer, ByVal fldname As String, ByVal CellColor As Color)

        ColumnErrorCount = ColumnErrorCount + 1
        RowErrorCount = RowErrorCount + 1
        TotalErrorCount = TotalErrorCount + 1

        fpsheet.Sheets(0).Cells(Row, Col).Note = fpsheet.Sheets(0).Cells(Row, Col).Note & msg & vbNewLine
        fpsheet.Sheets(0).Cells(Row, Col).BackColor = CellColor

        ' Zero stands for "not yet recorded".
        If FirstRowInError = 0 Then
            FirstRowInError = Row
            FirstColInError = Col
        End If

        fpsheet.Sheets(0).RowHeader.Rows(Row).Label = Row + 1 & " (Error)"

        ' The log grows in blocks of 50. With 120 log rows, the 121st error raises the count to
        ' 121, which exceeds 120, so the sheet grows to 170 rows and the entry lands at index 120.
        If TotalErrorCount > fpsheet.Sheets(1).RowCount Then
            fpsheet.Sheets(1).RowCount = fpsheet.Sheets(1).RowCount + 50
        End If

        ' Row and column are stored 1-based to match the row header labels.
        fpsheet.Sheets(1).Cells(CInt(TotalErrorCount - 1), 0).Value = Row + 1
        fpsheet.Sheets(1).Cells(CInt(TotalErrorCount - 1), 1).Value = fldname
        fpsheet.Sheets(1).Cells(CInt(TotalErrorCount - 1), 2).Value = msg
        fpsheet.Sheets(1).Cells(CInt(TotalErrorCount - 1), 3).Value = Col + 1

    End Sub

    ''' <summary>
    ''' Writes an import outcome to sheet 2 at the same index as the import row, so log row n
    ''' describes data row n. The sheet grows by 50 rows when the index reaches its end. Messages
    ''' starting with "Skipped" are shaded light yellow and all others white.
    ''' </summary>
    Private Sub WriteImportLogEntry(ByVal msg As String, ByVal Row As Long)
        If Row >= fpsheet.Sheets(2).RowCount Then
            fpsheet.Sheets(2).RowCount = fpsheet.Sheets(2).RowCount + 50
        End If
        fpsheet.Sheets(2).Cells(Row, 0).Value = msg
        If InStr(Strings.Left(msg, 7), "Skipped") > 0 Then
            fpsheet.Sheets(2).Cells(Row, 0).BackColor = Color.LightYellow
        Else
            fpsheet.Sheets(2).Cells(Row, 0).BackColor = Color.White
        End If
    End Sub

    Private Sub toolValidate_Click(sender As Object, e As System.EventArgs) Handles toolValidate.Click
        ' Validation needs text in cell (0,0); otherwise the click does nothing.
        If SheetHasData() Then ValidateData()
    End Sub

    Private Sub toolStopValidation_Click(sender As System.Object, e As System.EventArgs) Handles toolStopValidation.Click
        ' The validation loop reads this on its next row, after Application.DoEvents has handled
        ' the click.
        StopProcess = True
    End Sub

    ''' <summary>
    ''' A double-click on a column header opens the mapping form modally and then rebuilds the
    ''' mapping from the current column labels; double-clicks on data cells are ignored.
    ''' </summary>
    Private Sub fpsheet_CellDoubleClick(sender As Object, e As FarPoint.Win.Spread.CellClickEventArgs) Handles fpsheet.CellDoubleClick
        If e.ColumnHeader Then
            If SheetHasData() Then
                frmMap.ShowDialog()
                MapData()
            End If
        End If
    End Sub

    Private Sub fpsheet_TextTipFetch(sender As Object, e As FarPoint.Win.Spread.TextTipFetchEventArgs) Handles fpsheet.TextTipFetch
        ' Tips appear only for cell notes, which is how validation messages show when hovering
        ' over a cell.
        If Not e.FetchCellNote Then e.ShowTip = False
    End Sub

    Private Sub toolImport_Click(sender As Object, e As System.EventArgs) Handles toolImport.Click
        'Import data to sql table
        ImportData()
    End Sub

    ''' <summary>
    ''' Writes each data row to SelectedTable over one shared connection, using the key filter from
    ''' CreateFilter to choose the action. Rows labeled "(Error)" or blank are skipped, a row with
    ''' no match is inserted subject to the Staff cap, and a matching row is updated only when
    ''' Update is checked. Each outcome goes to the sheet 2 log and the tallies, and a failure
    ''' outside the per-row handlers ends the import with a message box.
    ''' </summary>
    Private Sub ImportData()

        Dim cn As SqlClient.SqlConnection = Nothing
        Try

            fpsheet.SuspendLayout()

            'Reset sheets 1 and 2
            fpsheet.Sheets(1).Reset()
            SetupSheet(1)
            fpsheet.Sheets(1).RowCount = GetRowCount()
            fpsheet.Sheets(2).Reset()
            SetupSheet(2)
            fpsheet.Sheets(2).RowCount = GetRowCount()

            'Variables
            Dim strFieldList As String = ""
            Dim strPKFields As String = ""
            Dim strFilter As String = ""
            Dim strMessage As String = ""
            Dim recs As Long = 0
            Dim CurrRow As Integer = 0
            RecsAdded = 0
            RecsUpdated = 0
            RecsSkipped = 0
            VLItemsAdded = 0
            Dim currentrow As Long = 0

            'Set up spreadsheet
            sbProgress.Maximum = fpsheet.Sheets(0).Rows.Count
            sbProgress.Value = 1
            sbProgress.Visible = True
            StopProcess = False
            ToolStopImport.Visible = True
            ToolStopImport.Enabled = True
            toolImport.Visible = False

            'Get Field List and Primary Key Field List
            Dim dvImportFields As DataView = New DataView(tblDictionary, "MappedColumn = '1'", "", DataViewRowState.CurrentRows)
            If dvImportFields.Count > 0 Then

            End If

            Dim FirstField As Boolean = True
            Dim FirstKey As Boolean = True
            NonUpdatableFieldCount = 0
            ' Lists the mapped fields in bracketed form, so names with special characters are
            ' valid identifiers, and collects the primary key fields separately.
            For Each drv As DataRowView In dvImportFields
                '
                'Construct field list for SQL Update and Insert Commands.
                'Reference: https://stackoverflow.com/questions/972959/how-to-use-special-characters-in-a-column-name
                'Any identifiers that contain special characters are to be enclosed in square brackets rather than single quotes
                '

                'Store the names of all fields that cannot be updated in a string array.
                If drv.Row("IsIdentity") = 1 Or drv.Row("IsComputed") Then
                    NonUpdatableFields(NonUpdatableFieldCount) = drv.Row("FieldName").ToString
                    NonUpdatableFieldCount += 1
                End If

                'Construct Comma delimited list of all mapped fields
                If FirstField Then
                    strFieldList = strFieldList & "[" & drv.Row("FieldName").ToString & "]"
                    FirstField = False
                Else
                    strFieldList = strFieldList & ",[" & drv.Row("FieldName").ToString & "]"
                End If

                'Construct list of primary keys for filtering update recordset
                If drv.Row("IsPrimaryKey") = 1 Then
                    If FirstKey Then
                        strPKFields = strPKFields & "[" & drv.Row("FieldName").ToString & "]"
                        FirstKey = False
                    Else
                        strPKFields = strPKFields & ",[" & drv.Row("FieldName").ToString & "]"
                    End If
                End If

            Next

            'Import Data
            Dim rowCount As Integer = 0
            ' One connection serves every row's existence check, insert, update and value list
            ' addition; the outer Finally closes it however the loop ends.
            cn = New SqlClient.SqlConnection
            cn.ConnectionString = CnString
            cn.Open()

            'Import Data
            Dim bolAddError As Boolean

            For CurrRow = 0 To fpsheet.Sheets(0).Rows.Count - 1
                ' Yielding on every row lets a Stop Import click set StopProcess; the remaining
                ' rows are then passed over without work.
                Application.DoEvents()
                If StopProcess = False Then

                    currentrow = CurrRow
                    bolAddError = False
                    sbProgress.Value = CurrRow

                    'Create filter for obtaining SQL record
                    strFilter = CreateFilter(CurrRow)

                    'Check to see if row has already been marked as erroneous.
                    If InStr(fpsheet.Sheets(0).RowHeader.Rows(CurrRow).Label, "Error") > 0 Then
                        ' Only the row header label is consulted, so a row is skipped only if the
                        ' last validation run marked it; cells edited since then are not checked
                        ' again.
                        strMessage = "Skipped: " & strFilter & ", Row contains validation errors."
                        sbMessage.Text = "Importing row: " & Format(CurrRow + 1, "000000") & ", " & strMessage
                        WriteImportLogEntry(strMessage, CurrRow)
                        RecsSkipped = RecsSkipped + 1
                        GoTo NextCell
                    End If

                    'Check to see if row is blank
                    If RowIsBlank(CurrRow) Then
                        ' A row with no text in any column, mapped or not, is skipped without
                        ' querying the database.
                        strMessage = "Skipped: Import row is blank."
                        sbMessage.Text = "Importing row: " & Format(CurrRow + 1, "000000") & ", " & strMessage
                        WriteImportLogEntry(strMessage, CurrRow)
                        RecsSkipped = RecsSkipped + 1
                        GoTo NextCell
                    End If

                    Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
                    cmd.CommandType = CommandType.Text
                    cmd.Connection = cn

                    'Check for the existance of the current record.  
                    cmd.CommandText = "Select Count(*) FROM " & SelectedTable & " Where " & strFilter
                    ' The key filter decides between insert and update: a count of zero means no
                    ' row with these key values exists yet.
                    rowCount = CInt(cmd.ExecuteScalar)
                    If rowCount = 0 Then

                        'Check record count for STAFF before adding
                        Try
                            cmd = New SqlClient.SqlCommand
                            cmd.CommandType = CommandType.Text
                            cmd.Connection = cn
                            cmd.CommandText = "Select Count(*) FROM Staff"
                            recs = CInt(cmd.ExecuteScalar)
                            ' And binds tighter than Or, so this reads "(count below the cap And
                            ' table is STAFF) Or table is not STAFF". With a cap of 100 and 100
                            ' Staff rows, importing into Staff fails the test and prompts, while
                            ' any other table always passes. The Staff count is read for every
                            ' insert, whatever the table.
                            If recs < StaffLimit And UCase(SelectedTable) = "STAFF" Or UCase(SelectedTable) <> "STAFF" Then
                                'okay to add record
                                cmd.CommandText = BuildSQLAddCommand(CurrRow, dvImportFields, cmd)
                                cmd.ExecuteNonQuery()
                                ' recs is the Staff count read before this insert, so the label
                                ' shows one more.
                                lblStaffCount.Text = "Staff Records: " & recs + 1
                            Else
                                Dim Result As Integer = 0
                                Result = MsgBox("Unable to add records to Staff table because this would exceed the limit allowed by your software license." & vbNewLine _
                               & vbNewLine & "Do you want to stop the Import?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "Unable to add Staff Records")
                                ' Answering No skips this row and carries on to the next, which
                                ' meets the same cap and prompts again.
                                If Result = vbYes Then
                                    StopProcess = True
                                End If

                                strMessage = "Skipped: " & strFilter & " because the number of staff records allowed by your license was reached."
                                sbMessage.Text = "Error: " & Format(CurrRow + 1, "000000") & ", " & strMessage
                                WriteImportLogEntry(strMessage, CurrRow)
                                RecsSkipped = RecsSkipped + 1
                                ' The flag is set before the GoTo because leaving the Try block
                                ' runs the Finally block first, and the flag stops it from logging
                                ' the row as added.
                                bolAddError = True
                                GoTo NextCell
                            End If
                        Catch ex As Exception
                            strMessage = "Skipped: " & strFilter & " because " & ex.Message
                            sbMessage.Text = "Error: " & Format(CurrRow + 1, "000000") & ", " & strMessage
                            WriteImportLogEntry(strMessage, CurrRow)
                            RecsSkipped = RecsSkipped + 1
                            bolAddError = True
                        Finally
                            ' Runs after both success and failure, and only the flag tells them
                            ' apart, so every skipping path must set it first.
                            If Not bolAddError Then
                                strMessage = "Added: " & strFilter
                                sbMessage.Text = "Imported row: " & Format(CurrRow + 1, "000000") & ", " & strMessage
                                WriteImportLogEntry(strMessage, CurrRow)
                                RecsAdded = RecsAdded + 1
                            End If
                        End Try
                        GoTo NextCell
                    End If

                    'If the row already exists and update is enabled, update table
                    If chkUpdate.Checked Then
                        Try
                            ' The update reuses the command from the existence check. Its SET list
                            ' leaves out blank cells, so stored values survive where the import
                            ' row is empty.
                            cmd.CommandText = BuildSQLUpdateCommand(CurrRow, strFilter, dvImportFields, cmd)
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            strMessage = "Skipped: " & strFilter & " because " & ex.Message
                            sbMessage.Text = "Skipped: " & Format(CurrRow + 1, "000000") & ", " & strMessage
                            WriteImportLogEntry(strMessage, CurrRow)
                            RecsSkipped = RecsSkipped + 1
                            bolAddError = True
                        Finally
                            If Not bolAddError Then
                                strMessage = "Updated: " & strFilter
                                sbMessage.Text = "Imported row: " & Format(CurrRow + 1, "000000") & ", " & strMessage
                                WriteImportLogEntry(strMessage, CurrRow)
                                RecsUpdated = RecsUpdated + 1
                            End If
                        End Try
                        GoTo NextCell
                    End If

                    'If updates are not enabled
                    strMessage = "Skipped: " & strFilter & ", Record exists in database and [Update data if record exists] option was not selected."
                    sbMessage.Text = "Skipped: " & Format(CurrRow + 1, "000000") & ", " & strMessage
                    WriteImportLogEntry(strMessage, CurrRow)
                    RecsSkipped = RecsSkipped + 1

' Every per-row path jumps here; the label sits inside the If, so the stop check above still
' applies to each row.
NextCell:
                End If

            Next

            ' currentrow is the zero-based index of the last row handled.
            If StopProcess = True Then
                sbMessage.Text = "Import stopped at row: [" & currentrow & "]. Records Added: [" & RecsAdded & "], Updated: [" & RecsUpdated & "], Skipped: [" & RecsSkipped & "]"
            Else
                sbMessage.Text = "Import completed. Records Added: [" & RecsAdded & "], Updated: [" & RecsUpdated & "], Skipped: [" & RecsSkipped & "], Value List Items added: [" & VLItemsAdded & "]"
            End If

        Catch ex As Exception
            MsgBox("Unable to import the data." & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Exclamation, "Unable to Import Data")
        Finally
            ' cn is still Nothing if the failure came before it was created, which is why it is
            ' checked.
            If cn IsNot Nothing Then cn.Close()
            sbProgress.Visible = False
            ToolStopImport.Visible = False
            toolImport.Visible = True

            'Set spreadsheet off for Import
            fpsheet.ResumeLayout()
        End Try

    End Sub

    ''' <summary>
    ''' Builds the INSERT text for one sheet row from the mapped fields in dv, in dictionary order.
    ''' Identity and computed fields are left out, and blank or "&lt;DELETE&gt;" cells get a value
    ''' chosen by type. STAFPIN and STAFSSN values go into their _Encrypted columns through
    ''' ENCRYPTBYKEY, after a key-opening statement placed at the start of the same batch. Example:
    ''' ID (identity), Name "O'Neil" and Hire blank (datetime) give "Insert Into T([Name],[Hire])
    ''' Values ('O''Neil',NULL)".
    ''' </summary>
    Private Function BuildSQLAddCommand(ByVal Row As Integer, ByVal dv As DataView, ByVal cmd As SqlClient.SqlCommand) As String

        Dim strSQLAdd As String
        Dim blnFirstRow As Boolean = True
        Dim strFieldData As String = ""
        Dim strValueList As String = ""
        Dim sbFieldList As StringBuilder = New StringBuilder
        Dim sbFieldData As StringBuilder = New StringBuilder
        Dim sbSQL As StringBuilder = New StringBuilder
        Dim EncryptionKeyOpen As Boolean = False

        For Each drv As DataRowView In dv
            ' Trailing spaces are removed but leading ones kept; the cell is found through
            ' SheetLocation, which MapData sets.
            strFieldData = RTrim(fpsheet.Sheets(0).Cells(Row, CInt(drv.Row("SheetLocation"))).Text)

            'Set value of the LastUpdate or LastUpdatedBy fields which were disabled during form creation
            If InStr(drv.Row("FieldName").ToString, "LastUpdate") > 0 Then
                ' LastUpdate fields ignore the sheet and take the current local time as text in
                ' the current culture's format. The time is also written back to the cell, so the
                ' sheet shows what was sent.
                strFieldData = Now.ToString
                fpsheet.Sheets(0).Cells(Row, CInt(drv.Row("SheetLocation"))).Text = Now.ToString
            End If
            If InStr(drv.Row("FieldName").ToString, "UpdatedBy") > 0 Then
                strFieldData = "PDExpress Import"
                fpsheet.Sheets(0).Cells(Row, CInt(drv.Row("SheetLocation"))).Text = "PDExpress Import"
            End If
            'Open the encryption key if it is needed to encrypt STAFPIN or STAFSSN
            If drv.Row("FieldName").ToString = "STAFPIN" Or drv.Row("FieldName").ToString = "STAFSSN" Then
                ' The key is opened once per statement, even when both STAFPIN and STAFSSN are
                ' mapped.
                If EncryptionKeyOpen = False Then
                    sbSQL.Append("OPEN SYMMETRIC KEY PDExpressEncryptionKey DECRYPTION ")
                    sbSQL.Append("BY CERTIFICATE PDExpressEncryptionCertificate ")
                    EncryptionKeyOpen = True
                End If
            End If

            ' These placeholder texts are treated as blank, so they never reach the database as
            ' data.
            If strFieldData = "(Not Displayed)" Or strFieldData = "(Encrypted)" Then strFieldData = ""

            'If there is a corresponding value list, add value to value list if not already present
            If chkUpdateValuelists.Checked Then
                If Not IsDBNull(drv.Row("ValueList")) Then
                    'Obtain the value list associated with this field
                    strValueList = drv.Row("ValueList").ToString
                    If Len(strValueList) > 0 AndAlso Len(strFieldData) > 0 Then
                        If Not UCase(strFieldData) = "<DELETE>" Then
                            AddValueListItem(strValueList, strFieldData, cmd)
                        End If
                    End If
                End If
            End If

            'Double any single quotes so the value stays a literal in the SQL command
            strFieldData = Replace(strFieldData, "'", "''")

            'Exclude fields that cannot be modified from SQL Update String
            If blnFirstRow Then

                ' blnFirstRow turns False only once a field is actually appended. Identity or
                ' computed fields skipped before it therefore do not take the comma-free first
                ' position.
                If drv.Row("IsIdentity") = 0 And
                   drv.Row("IsComputed") = 0 Then

                    'generate SQL field list for update command, then add data to be used for the insertion
                    Dim fldname As String
                    fldname = UCase(drv.Row("FieldName").ToString)

                    ' A blank PIN or SSN adds neither a column nor a value, so the encrypted
                    ' column keeps its table default.
                    If fldname = "STAFPIN" Then
                        If Len(strFieldData) > 0 Then
                            sbFieldList.Append("[STAFPIN_Encrypted]")
                        Else
                            GoTo NEXTROW
                        End If
                    ElseIf fldname = "STAFSSN" Then
                        If Len(strFieldData) > 0 Then
                            sbFieldList.Append("[STAFSSN_Encrypted]")
                        Else
                            GoTo NEXTROW
                        End If
                    Else
                        sbFieldList.Append("[" & drv.Row("FieldName").ToString & "]")
                    End If

                    ' In this branch a blank or "<DELETE>" cell gets a value by SQL type: NULL for
                    ' datetime, '0' for money and integer types, an empty string for varchar, and
                    ' NULL for anything else.
                    If Len(strFieldData) > 0 Then
                        If UCase(strFieldData) = "<DELETE>" Then
                            Select Case UCase(drv.Row("DataType").ToString)
                                Case "DATETIME"
                                    sbFieldData.Append("NULL")
                                Case "MONEY", "INT", "BIGINT"
                                    sbFieldData.Append("'0'")
                                Case "VARCHAR"
                                    sbFieldData.Append("''")
                                Case Else
                                    sbFieldData.Append("NULL")
                            End Select
                        Else
                            Select Case UCase(drv.Row("FieldName").ToString)
                                Case "STAFPIN", "STAFSSN"
                                    ' ENCRYPTBYKEY depends on the symmetric key opened by the
                                    ' statement at the start of the batch.
                                    sbFieldData.Append("ENCRYPTBYKEY(KEY_GUID('PDExpressEncryptionKey'),'" & strFieldData & "')")
                                Case Else
                                    sbFieldData.Append("'" & strFieldData & "'")
                            End Select
                        End If
                    Else
                        Select Case UCase(drv.Row("DataType").ToString)
                            Case "DATETIME"
                                sbFieldData.Append("NULL")
                            Case "MONEY", "INT", "BIGINT"
                                sbFieldData.Append("'0'")
                            Case "VARCHAR"
                                sbFieldData.Append("''")
                            Case Else
                                sbFieldData.Append("NULL")
                        End Select
                    End If

                    blnFirstRow = False
                End If

            Else 'Set value of field

                ' Later fields are prefixed by a comma in both the column list and the value list.
                If drv.Row("IsIdentity") = 0 And
                   drv.Row("IsComputed") = 0 Then
                    'generate sql for add into staff table
                    Dim fldname As String
                    fldname = UCase(drv.Row("FieldName").ToString)
                    If fldname = "STAFPIN" Then
                        If Len(strFieldData) > 0 Then
                            sbFieldList.Append(",[STAFPIN_Encrypted]")
                        Else
                            GoTo NEXTROW
                        End If
                    ElseIf fldname = "STAFSSN" Then
                        If Len(strFieldData) > 0 Then
                            sbFieldList.Append(",[STAFSSN_Encrypted]")
                        Else
                            GoTo NEXTROW
                        End If
                    Else
                        sbFieldList.Append(",[" & drv.Row("FieldName").ToString & "]")
                    End If

                    If Len(strFieldData) > 0 Then
                        If UCase(strFieldData) = "<DELETE>" Then
                            Select Case UCase(drv.Row("DataType").ToString)
                                Case "DATETIME"
                                    sbFieldData.Append(",NULL")
                                Case "MONEY"
                                    sbFieldData.Append(",'0'")
                                Case "VARCHAR"
                                    sbFieldData.Append(",''")
                                Case Else
                                    sbFieldData.Append(",NULL")
                            End Select
                        Else
                            Select Case UCase(drv.Row("FieldName").ToString)
                                Case "STAFPIN", "STAFSSN"
                                    sbFieldData.Append(",ENCRYPTBYKEY(KEY_GUID('PDExpressEncryptionKey'),'" & strFieldData & "')")
                                Case Else
                                    sbFieldData.Append(",'" & strFieldData & "'")
                            End Select
                        End If
                    Else
                        Select Case UCase(drv.Row("DataType").ToString)
                            Case "DATETIME"
                                sbFieldData.Append(",NULL")
                            Case "MONEY"
                                sbFieldData.Append(",'0'")
                            Case "VARCHAR"
                                sbFieldData.Append(",''")
                            Case Else
                                sbFieldData.Append(",NULL")
                        End Select
                    End If

                End If

            End If

' Jumping here skips a field entirely, keeping the column list and the value list aligned.
NEXTROW:

        Next

        ' The column list and the values are joined after the loop and after any key-opening text
        ' already in sbSQL, so both run as one batch.
        sbSQL.Append("Insert Into " & SelectedTable & "(")
        sbSQL.Append(sbFieldList.ToString)
        sbSQL.Append(") Values (")
        sbSQL.Append(sbFieldData.ToString)
        sbSQL.Append(")")

        strSQLAdd = sbSQL.ToString
        Return strSQLAdd

    End Function

    ''' <summary>
    ''' Adds ListValue to the value list ListID in VALD when no row has that key yet, using the
    ''' caller's command and connection. Values longer than 50 characters are skipped without a
    ''' message. Parameters are cleared on entry and on exit, so whatever the caller runs next has
    ''' no leftover parameters.
    ''' </summary>
    Private Sub AddValueListItem(ByVal ListID As String, ByVal ListValue As String, ByVal cmd As SqlClient.SqlCommand)

        'Commit values to valuelist table if not already present
        If Len(ListValue) > 50 Then
            Exit Sub
        End If

        Dim CurrentRecCount As Integer = 0

        'Check for value in (Valuelist) VALD table
        Dim sb As StringBuilder = New StringBuilder
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@ListID", ListID)
        cmd.Parameters.AddWithValue("@ListValue", ListValue)
        ' The existence check and the insert share the same two parameters, added once.
        cmd.CommandText = "Select Count(*) FROM VALD Where VALDListID = @ListID AND VALDKey = @ListValue"
        CurrentRecCount = CInt(cmd.ExecuteScalar)

        'Commit VALD entry if not present
        'Note: Valuelist will automatically update VALH entry for value list changes.
        'Note: For CAMP field VALDKey = campus abbreviation.
        sb.Append("Insert Into VALD (VALDListID,VALDKey,VALDProtected,VALDData,VALDDetailFormID,VALDProfileFormID,VALDProposalFormID) ")
        sb.Append("Values (")
        sb.Append("@ListID,")
        sb.Append("@ListValue,")
        ' The new item is unprotected, with empty data and zero form IDs.
        sb.Append("'0','','0','0','0'")
        sb.Append(")")

        If CurrentRecCount = 0 Then
            cmd.CommandText = sb.ToString
            cmd.ExecuteNonQuery()
            ' Counted for the completion message in ImportData.
            VLItemsAdded = VLItemsAdded + 1
        End If
        cmd.Parameters.Clear()

    End Sub

    ''' <summary>
    ''' Builds the UPDATE text for one sheet row, limited by the key filter from CreateFilter.
    ''' Identity and computed fields are left out, and blank cells are left out too, so their stored
    ''' values stay. "&lt;DELETE&gt;" sets a value by type, and STAFPIN or STAFSSN write
    ''' ENCRYPTBYKEY results into their _Encrypted columns. Example: ID (identity key, 7), Name
    ''' "Ann", Phone blank and Notes "&lt;DELETE&gt;" (varchar) give "Update T Set [Name] =
    ''' 'Ann',[Notes] = '' Where ID = '7'".
    ''' </summary>
    Private Function BuildSQLUpdateCommand(ByVal Row As Integer, ByVal strFilter As String, ByVal dv As DataView, ByVal cmd As SqlClient.SqlCommand) As String

        Dim strSQLUpdate As String
        Dim blnFirstRow As Boolean = True
        Dim strFieldData As String

        'CREATE UPDATE COMMAND
        Dim strValueList As String = ""

        Dim sbSetFields As StringBuilder = New StringBuilder
        Dim sbUpdate As StringBuilder = New StringBuilder

        Dim blnUpdEncrypt As Boolean = False
        Dim sbUpdEncrypt As StringBuilder = New StringBuilder
        sbUpdate.Append("Update " & SelectedTable & " Set ")
        ' The key-opening text is prepared up front and placed before the UPDATE only when a PIN
        ' or SSN field is mapped.
        sbUpdEncrypt.Append("OPEN SYMMETRIC KEY PDExpressEncryptionKey DECRYPTION ")
        sbUpdEncrypt.Append("BY CERTIFICATE PDExpressEncryptionCertificate ")

        For Each drv As DataRowView In dv

            'Do not include fields that cannot be updated in the SQL update command
            If (drv.Row("IsIdentity") = 1 Or drv.Row("IsComputed") = 1) Then GoTo NEXTROW

            ' Mapped non-identity key fields are also written into the SET list, with the same
            ' values the filter matches on.
            strFieldData = RTrim(fpsheet.Sheets(0).Cells(Row, CInt(drv.Row("SheetLocation"))).Text)
            'Set value of the LastUpdate or LastUpdatedBy fields which were disabled during form creation
            If InStr(drv.Row("FieldName").ToString, "LastUpdate") > 0 Then
                strFieldData = Now.ToString
                fpsheet.Sheets(0).Cells(Row, CInt(drv.Row("SheetLocation"))).Text = Now.ToString
            End If
            If InStr(drv.Row("FieldName").ToString, "UpdatedBy") > 0 Then
                strFieldData = "PDExpress Import"
                fpsheet.Sheets(0).Cells(Row, CInt(drv.Row("SheetLocation"))).Text = "PDExpress Import"
            End If
            'Set flag if update to staffpin field (requires special decryption statement)
            If drv.Row("FieldName").ToString = "STAFPIN" Or drv.Row("FieldName").ToString = "STAFSSN" Then
                ' The flag is set even when the PIN or SSN cell is blank, so the key may be opened
                ' without being used.
                blnUpdEncrypt = True
            End If

            ' Placeholder texts become blank and so drop out of the SET list, leaving the stored
            ' encrypted values alone.
            If strFieldData = "(Not Displayed)" Or strFieldData = "(Encrypted)" Then strFieldData = ""

            'Check for value list and add value
            If chkUpdateValuelists.Checked Then
                If Not IsDBNull(drv.Row("ValueList")) Then
                    'Obtain the value list associated with this field
                    strValueList = drv.Row("ValueList").ToString
                    If Len(strValueList) > 0 AndAlso Len(strFieldData) > 0 Then
                        If Not UCase(strFieldData) = "<DELETE>" Then
                            AddValueListItem(strValueList, strFieldData, cmd)
                        End If
                    End If
                End If
            End If

            'Double any single quotes so the value stays a literal in the SQL command
            strFieldData = Replace(strFieldData, "'", "''")
            '
            'Modify field data
            If blnFirstRow Then

                'Do not prefix first item in list with a comma
                If drv.Row("IsComputed") = 1 Then GoTo NEXTROW
                ' Blank cells add nothing, and blnFirstRow stays True until a field is written, so
                ' the first written assignment gets no comma.
                If Len(strFieldData) > 0 Then
                    blnFirstRow = False
                    If UCase(strFieldData) = "<DELETE>" Then
                        Select Case UCase(drv.Row("DataType").ToString)
                            Case "DATETIME"
                                sbSetFields.Append("[" & drv.Row("FieldName").ToString & "] = NULL")
                            Case "MONEY"
                                sbSetFields.Append("[" & drv.Row("FieldName").ToString & "] = '0'")
                            Case "VARCHAR"
                                sbSetFields.Append("[" & drv.Row("FieldName").ToString & "] = ''")
                            Case Else
                                sbSetFields.Append("[" & drv.Row("FieldName").ToString & "] = NULL")
                        End Select
                    Else
                        Select Case UCase(drv.Row("FieldName").ToString)
                            Case "STAFPIN"
                                sbSetFields.Append("[STAFPIN_Encrypted] = ENCRYPTBYKEY(KEY_GUID('PDExpressEncryptionKey'),'" & strFieldData & "')")
                            Case "STAFSSN"
                                sbSetFields.Append("[STAFSSN_Encrypted] = ENCRYPTBYKEY(KEY_GUID('PDExpressEncryptionKey'),'" & strFieldData & "')")
                            Case Else
                                sbSetFields.Append("[" & drv.Row("FieldName").ToString & "] = '" & strFieldData & "'")
                        End Select
                    End If
                End If

            Else

                If drv.Row("IsComputed") = 1 Then GoTo NEXTROW
                If Len(strFieldData) > 0 Then
                    If UCase(strFieldData) = "<DELETE>" Then
                        Select Case UCase(drv.Row("DataType").ToString)
                            Case "DATETIME"
                                sbSetFields.Append(",[" & drv.Row("FieldName").ToString & "] = NULL")
                            Case "MONEY"
                                sbSetFields.Append(",[" & drv.Row("FieldName").ToString & "] = '0'")
                            Case "VARCHAR"
                                sbSetFields.Append(",[" & drv.Row("FieldName").ToString & "] = ''")
                            Case Else
                                sbSetFields.Append(",[" & drv.Row("FieldName").ToString & "] = NULL")
                        End Select
                    Else
                        Select Case UCase(drv.Row("FieldName").ToString)
                            Case "STAFPIN"
                                sbSetFields.Append(",[STAFPIN_Encrypted] = ENCRYPTBYKEY(KEY_GUID('PDExpressEncryptionKey'),'" & strFieldData & "')")
                            Case "STAFSSN"
                                sbSetFields.Append(",[STAFSSN_Encrypted] = ENCRYPTBYKEY(KEY_GUID('PDExpressEncryptionKey'),'" & strFieldData & "')")
                            Case Else
                                sbSetFields.Append(",[" & drv.Row("FieldName").ToString & "] = '" & strFieldData & "'")
                        End Select
                    End If
                End If

            End If

NEXTROW:

        Next

        ' The filter is the same text the existence check used, so the update touches the rows
        ' that check counted.
        sbSetFields.Append(" Where " & strFilter)

        Dim sb As StringBuilder = New StringBuilder

        If blnUpdEncrypt Then
            sb.Append(sbUpdEncrypt.ToString)
        End If

        'command to update table values
        sb.Append(sbUpdate.ToString)
        sb.Append(sbSetFields.ToString)

        strSQLUpdate = sb.ToString

        Return strSQLUpdate

    End Function

    ''' <summary>
    ''' Joins "Field = 'value'" for each mapped primary key field with AND, doubling apostrophes in
    ''' the values: keys A = "10" and B = "x'y" give "A = '10' AND B = 'x''y'". The text serves as
    ''' the WHERE clause of the existence check and the update, and as the row description in import
    ''' log messages.
    ''' </summary>
    Private Function CreateFilter(ByVal Row As Long) As String

        Dim strfilter As String = ""
        Dim blnFirstRow As Boolean = True
        Dim drv As DataRowView
        Dim dv As DataView
        dv = New DataView(tblDictionary, "IsPrimaryKey = '1' AND MappedColumn = '1'", "", DataViewRowState.CurrentRows)
        Dim Data As Object
        For Each drv In dv
            Data = fpsheet.Sheets(0).Cells(CInt(Row), CInt(drv.Row("SheetLocation"))).Text
            If blnFirstRow Then
                strfilter = strfilter & drv.Row("FieldName").ToString & " = '" & Replace(Data.ToString, "'", "''") & "'"
                blnFirstRow = False
            Else
                strfilter = strfilter & " AND " & drv.Row("FieldName").ToString & " = '" & Replace(Data.ToString, "'", "''") & "'"
            End If
        Next

        Return strfilter

    End Function

    ''' <summary>
    ''' True when no column of the row, mapped or not, has any text.
    ''' </summary>
    Private Function RowIsBlank(ByVal Row As Long) As Boolean

        Dim IsBlank As Boolean
        'Determine number of columns in import sheet with data
        Dim CellsWithData As Integer = 0
        For i As Long = 0 To fpsheet.Sheets(0).Columns.Count - 1
            If Len(fpsheet.Sheets(0).Cells(CInt(Row), CInt(i)).Text) > 0 Then
                CellsWithData = CellsWithData + 1
            End If
        Next

        If CellsWithData > 0 Then
            'import row contains data
            IsBlank = False
        Else
            'import row is blank
            IsBlank = True
        End If

        Return IsBlank

    End Function

    Private Sub ToolStopImport_Click(sender As System.Object, e As System.EventArgs) Handles ToolStopImport.Click
        ' ImportData reads this on its next row, after Application.DoEvents has handled the click.
        StopProcess = True
    End Sub

    ''' <summary>
    ''' Empties the chosen table once the confirmation form leaves "CONFIRMED". For Building and
    ''' Staff the delete spares the staff account the code looks up and that account's building, and
    ''' it is refused when the account cannot be found. A failure shows the database message
    ''' together with the statement that was run.
    ''' </summary>
    Private Sub toolDelete_Click(sender As Object, e As System.EventArgs) Handles toolDelete.Click

        If Len(toolTableList.Text) > 0 Then
            ConfirmationStatus = "CANCELLED"
            frmDeleteConfirmation.ShowDialog()
            If ConfirmationStatus = "CONFIRMED" Then
                Dim sb As StringBuilder = New StringBuilder
                Dim sbm As StringBuilder
                sb.Append("Delete From " & toolTableList.Text)

                Dim cn As SqlClient.SqlConnection
                cn = New SqlClient.SqlConnection
                cn.ConnectionString = CnString
                cn.Open()

                'Special Cases: Building and staff tables.. must leave PDExpress record
                Dim BuildingID As String = ""
                ' The account's building ID is read from Staff for both tables; an empty result
                ' means the account is missing, and nothing is deleted.
                If UCase(toolTableList.Text) = "BUILDING" Or UCase(toolTableList.Text) = "STAFF" Then
                    BuildingID = Common.GetValue("Select STAFBuildingID From Staff Where STAFStaffID = 'pdexpress'", CnString)
                    If Len(BuildingID) = 0 Then
                        sbm = New StringBuilder
                        sbm.Append("Unable to delete all records in the [" & toolTableList.Text & "] table because the PDExpress staff account has been deleted." &
                                   vbNewLine & vbNewLine)
                        sbm.Append("Performing this operation would prevent anyone from logging in to the system.")
                        MsgBox(sbm.ToString, MsgBoxStyle.Exclamation, "Unable to Delete Records in Table")
                        cn.Close()
                        Exit Sub
                    End If
                End If

                Select Case UCase(toolTableList.Text)
                    Case "BUILDING"
                        sb.Append(" Where BLDGBuildingID Not in ('" & BuildingID & "')")
                    Case "STAFF"
                        sb.Append(" Where STAFStaffID Not in ('pdexpress')")
                End Select

                Try
                    Dim dcom As SqlClient.SqlCommand = New SqlClient.SqlCommand
                    dcom.CommandType = CommandType.Text
                    dcom.Connection = cn
                    dcom.CommandText = sb.ToString
                    ' Sixty seconds leaves room for large tables; a timeout lands in the Catch
                    ' block like any other failure.
                    dcom.CommandTimeout = 60
                    dcom.ExecuteNonQuery()
                    cn.Close()
                    MsgBox("Records successfully deleted.", MsgBoxStyle.Information, "Operation Completed")
                Catch ex As Exception
                    sbm = New StringBuilder
                    sbm.Append("Unable to delete all records in the [" & toolTableList.Text & "] table because:" & vbNewLine & vbNewLine)
                    sbm.Append(ex.Message)

                    sbm.Append(vbNewLine & vbNewLine & "when attempting to run:" & vbNewLine & vbNewLine & sb.ToString)
                    cn.Close()
                    MsgBox(sbm.ToString, MsgBoxStyle.Exclamation, "Unable to Delete Records in Table")
                Finally

                End Try
            End If
        End If

    End Sub

    Private Sub toolSettings_Click(sender As Object, e As System.EventArgs) Handles toolSettings.Click
        Dim myForm As Form
        ' Shown modelessly, so the import form stays usable while settings are open.
        myForm = frmSettings
        myForm.Show()
    End Sub

    Private Sub btnVideo_Click(sender As Object, e As EventArgs) Handles btnVideo.Click
        ' Opens the page through the shell's default handler for the address.
        System.Diagnostics.Process.Start("http://www.vendor.example/support/portals/0/video/2018/ToolsImport.htm")
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        ' Opens the document through the shell's default handler for the address.
        System.Diagnostics.Process.Start("http://www.vendor.example/support/portals/0/downloads/2018/2018ImportInstructions.pdf")
    End Sub

End Class
