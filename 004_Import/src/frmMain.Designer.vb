<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.toolstrip = New System.Windows.Forms.ToolStrip()
        Me.toolNew = New System.Windows.Forms.ToolStripButton()
        Me.toolSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.toolTableList = New System.Windows.Forms.ToolStripComboBox()
        Me.toolSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolOpen = New System.Windows.Forms.ToolStripButton()
        Me.toolSave = New System.Windows.Forms.ToolStripButton()
        Me.toolValidate = New System.Windows.Forms.ToolStripButton()
        Me.toolStopValidation = New System.Windows.Forms.ToolStripButton()
        Me.toolImport = New System.Windows.Forms.ToolStripButton()
        Me.ToolStopImport = New System.Windows.Forms.ToolStripButton()
        Me.toolDelete = New System.Windows.Forms.ToolStripButton()
        Me.toolSettings = New System.Windows.Forms.ToolStripButton()
        Me.btnHelp = New System.Windows.Forms.ToolStripButton()
        Me.btnVideo = New System.Windows.Forms.ToolStripButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.fpsheet = New FarPoint.Win.Spread.FpSpread()
        Me.SheetView1 = New FarPoint.Win.Spread.SheetView()
        Me.SheetView2 = New FarPoint.Win.Spread.SheetView()
        Me.SheetView3 = New FarPoint.Win.Spread.SheetView()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkUpdate = New Telerik.WinControls.UI.RadCheckBox()
        Me.chkUpdateValuelists = New Telerik.WinControls.UI.RadCheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.statusbar = New System.Windows.Forms.StatusStrip()
        Me.sbMessage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.sbProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.lblStaffCount = New System.Windows.Forms.ToolStripStatusLabel()
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog()
        Me.dlgSave = New System.Windows.Forms.SaveFileDialog()
        Me.Office2007SilverTheme1 = New Telerik.WinControls.Themes.Office2007SilverTheme()
        Me.toolstrip.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.fpsheet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SheetView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SheetView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SheetView3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.chkUpdate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkUpdateValuelists, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.statusbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolstrip
        '
        Me.toolstrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolNew, Me.toolSeparator1, Me.toolLabel1, Me.toolTableList, Me.toolSeparator2, Me.toolOpen, Me.toolSave, Me.toolValidate, Me.toolStopValidation, Me.toolImport, Me.ToolStopImport, Me.toolDelete, Me.toolSettings, Me.btnHelp, Me.btnVideo})
        Me.toolstrip.Location = New System.Drawing.Point(0, 0)
        Me.toolstrip.Name = "toolstrip"
        Me.toolstrip.Size = New System.Drawing.Size(912, 25)
        Me.toolstrip.TabIndex = 1
        Me.toolstrip.Text = "ToolStrip1"
        '
        'toolNew
        '
        Me.toolNew.Image = My.Resources.Resources.table_new
        Me.toolNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolNew.Name = "toolNew"
        Me.toolNew.Size = New System.Drawing.Size(51, 22)
        Me.toolNew.Text = "New"
        '
        'toolSeparator1
        '
        Me.toolSeparator1.Name = "toolSeparator1"
        Me.toolSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'toolLabel1
        '
        Me.toolLabel1.Name = "toolLabel1"
        Me.toolLabel1.Size = New System.Drawing.Size(90, 22)
        Me.toolLabel1.Text = "Database Table:"
        '
        'toolTableList
        '
        Me.toolTableList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.toolTableList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.toolTableList.Name = "toolTableList"
        Me.toolTableList.Size = New System.Drawing.Size(150, 25)
        '
        'toolSeparator2
        '
        Me.toolSeparator2.Name = "toolSeparator2"
        Me.toolSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'toolOpen
        '
        Me.toolOpen.Enabled = False
        Me.toolOpen.Image = My.Resources.Resources.folder_out
        Me.toolOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpen.Name = "toolOpen"
        Me.toolOpen.Size = New System.Drawing.Size(101, 22)
        Me.toolOpen.Text = "Open data file"
        '
        'toolSave
        '
        Me.toolSave.Enabled = False
        Me.toolSave.Image = My.Resources.Resources.disk_blue
        Me.toolSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSave.Name = "toolSave"
        Me.toolSave.Size = New System.Drawing.Size(77, 22)
        Me.toolSave.Text = "Save data"
        '
        'toolValidate
        '
        Me.toolValidate.Enabled = False
        Me.toolValidate.Image = My.Resources.Resources.table_view
        Me.toolValidate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolValidate.Name = "toolValidate"
        Me.toolValidate.Size = New System.Drawing.Size(69, 22)
        Me.toolValidate.Text = "Validate"
        '
        'toolStopValidation
        '
        Me.toolStopValidation.Image = My.Resources.Resources._stop
        Me.toolStopValidation.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStopValidation.Name = "toolStopValidation"
        Me.toolStopValidation.Size = New System.Drawing.Size(107, 22)
        Me.toolStopValidation.Text = "Stop Validation"
        Me.toolStopValidation.Visible = False
        '
        'toolImport
        '
        Me.toolImport.Enabled = False
        Me.toolImport.Image = My.Resources.Resources.import1
        Me.toolImport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolImport.Name = "toolImport"
        Me.toolImport.Size = New System.Drawing.Size(63, 22)
        Me.toolImport.Text = "Import"
        '
        'ToolStopImport
        '
        Me.ToolStopImport.Image = My.Resources.Resources._stop
        Me.ToolStopImport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStopImport.Name = "ToolStopImport"
        Me.ToolStopImport.Size = New System.Drawing.Size(90, 22)
        Me.ToolStopImport.Text = "Stop Import"
        Me.ToolStopImport.Visible = False
        '
        'toolDelete
        '
        Me.toolDelete.Enabled = False
        Me.toolDelete.Image = CType(resources.GetObject("toolDelete.Image"), System.Drawing.Image)
        Me.toolDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolDelete.Name = "toolDelete"
        Me.toolDelete.Size = New System.Drawing.Size(117, 22)
        Me.toolDelete.Text = "Delete all records"
        '
        'toolSettings
        '
        Me.toolSettings.Image = CType(resources.GetObject("toolSettings.Image"), System.Drawing.Image)
        Me.toolSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSettings.Name = "toolSettings"
        Me.toolSettings.Size = New System.Drawing.Size(69, 22)
        Me.toolSettings.Text = "Settings"
        Me.toolSettings.Visible = False
        '
        'btnHelp
        '
        Me.btnHelp.Image = CType(resources.GetObject("btnHelp.Image"), System.Drawing.Image)
        Me.btnHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(52, 22)
        Me.btnHelp.Text = "Help"
        '
        'btnVideo
        '
        Me.btnVideo.Image = CType(resources.GetObject("btnVideo.Image"), System.Drawing.Image)
        Me.btnVideo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnVideo.Name = "btnVideo"
        Me.btnVideo.Size = New System.Drawing.Size(101, 22)
        Me.btnVideo.Text = "Video Tutorial"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.fpsheet)
        Me.Panel1.Location = New System.Drawing.Point(0, 25)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(912, 602)
        Me.Panel1.TabIndex = 3
        '
        'fpsheet
        '
        Me.fpsheet.AccessibleDescription = "fpsheet, Import Log, Row 0, Column 0, "
        Me.fpsheet.BackColor = System.Drawing.Color.Transparent
        Me.fpsheet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fpsheet.Location = New System.Drawing.Point(0, 0)
        Me.fpsheet.Name = "fpsheet"
        Me.fpsheet.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fpsheet.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.SheetView1, Me.SheetView2, Me.SheetView3})
        Me.fpsheet.Size = New System.Drawing.Size(912, 602)
        Me.fpsheet.TabIndex = 0
        Me.fpsheet.TabStripInsertTab = False
        Me.fpsheet.TabStripPolicy = FarPoint.Win.Spread.TabStripPolicy.AsNeeded
        '
        'SheetView1
        '
        Me.SheetView1.Reset()
        Me.SheetView1.SheetName = "Import Data"
        Me.SheetView1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
        Me.SheetView1.RowHeader.Columns.Default.Resizable = True
        Me.SheetView1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.A1
        '
        'SheetView2
        '
        Me.SheetView2.Reset()
        Me.SheetView2.SheetName = "Validation Log"
        '
        'SheetView3
        '
        Me.SheetView3.Reset()
        Me.SheetView3.SheetName = "Import Log"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.GroupBox1)
        Me.Panel2.Controls.Add(Me.statusbar)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 628)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(912, 68)
        Me.Panel2.TabIndex = 5
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkUpdate)
        Me.GroupBox1.Controls.Add(Me.chkUpdateValuelists)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(912, 43)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Options"
        '
        'chkUpdate
        '
        Me.chkUpdate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkUpdate.Location = New System.Drawing.Point(27, 18)
        Me.chkUpdate.Name = "chkUpdate"
        Me.chkUpdate.Size = New System.Drawing.Size(157, 18)
        Me.chkUpdate.TabIndex = 6
        Me.chkUpdate.Text = "Update data if record exists"
        Me.chkUpdate.ThemeName = "Office2007Silver"
        '
        'chkUpdateValuelists
        '
        Me.chkUpdateValuelists.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkUpdateValuelists.Location = New System.Drawing.Point(219, 18)
        Me.chkUpdateValuelists.Name = "chkUpdateValuelists"
        Me.chkUpdateValuelists.Size = New System.Drawing.Size(211, 18)
        Me.chkUpdateValuelists.TabIndex = 5
        Me.chkUpdateValuelists.Text = "Add unrecognized values to value lists"
        Me.chkUpdateValuelists.ThemeName = "Office2007Silver"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Blue
        Me.Label1.Location = New System.Drawing.Point(497, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(382, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Note: Enter <DELETE> in a cell to delete its contents from the database record."
        '
        'statusbar
        '
        Me.statusbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.sbMessage, Me.sbProgress, Me.lblStaffCount})
        Me.statusbar.Location = New System.Drawing.Point(0, 46)
        Me.statusbar.Name = "statusbar"
        Me.statusbar.Size = New System.Drawing.Size(912, 22)
        Me.statusbar.TabIndex = 5
        Me.statusbar.Text = "StatusStrip1"
        '
        'sbMessage
        '
        Me.sbMessage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.sbMessage.Name = "sbMessage"
        Me.sbMessage.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.sbMessage.Size = New System.Drawing.Size(887, 17)
        Me.sbMessage.Spring = True
        Me.sbMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'sbProgress
        '
        Me.sbProgress.Name = "sbProgress"
        Me.sbProgress.Size = New System.Drawing.Size(200, 16)
        Me.sbProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.sbProgress.Visible = False
        '
        'lblStaffCount
        '
        Me.lblStaffCount.Name = "lblStaffCount"
        Me.lblStaffCount.Size = New System.Drawing.Size(10, 17)
        Me.lblStaffCount.Text = " "
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(912, 696)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.toolstrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PDExpress Import (2018.0.0)"
        Me.toolstrip.ResumeLayout(False)
        Me.toolstrip.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        CType(Me.fpsheet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SheetView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SheetView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SheetView3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.chkUpdate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkUpdateValuelists, System.ComponentModel.ISupportInitialize).EndInit()
        Me.statusbar.ResumeLayout(False)
        Me.statusbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents toolstrip As System.Windows.Forms.ToolStrip
    Friend WithEvents toolNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents toolTableList As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents toolOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolValidate As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolImport As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents fpsheet As FarPoint.Win.Spread.FpSpread
    Friend WithEvents SheetView1 As FarPoint.Win.Spread.SheetView
    Friend WithEvents SheetView2 As FarPoint.Win.Spread.SheetView
    Friend WithEvents SheetView3 As FarPoint.Win.Spread.SheetView
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents statusbar As System.Windows.Forms.StatusStrip
    Friend WithEvents sbMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents sbProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents dlgSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents toolStopValidation As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStopImport As System.Windows.Forms.ToolStripButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents toolDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSettings As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblStaffCount As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents chkUpdate As Telerik.WinControls.UI.RadCheckBox
    Friend WithEvents chkUpdateValuelists As Telerik.WinControls.UI.RadCheckBox
    Friend WithEvents Office2007SilverTheme1 As Telerik.WinControls.Themes.Office2007SilverTheme
    Friend WithEvents btnVideo As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnHelp As System.Windows.Forms.ToolStripButton

End Class
