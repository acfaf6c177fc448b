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
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnNew = New System.Windows.Forms.ToolStripButton()
        Me.btnRun = New System.Windows.Forms.ToolStripButton()
        Me.btnSaveResults = New System.Windows.Forms.ToolStripButton()
        Me.btnSaveQuery = New System.Windows.Forms.ToolStripButton()
        Me.btnDeleteQueries = New System.Windows.Forms.ToolStripButton()
        Me.btnDesign = New System.Windows.Forms.ToolStripButton()
        Me.btnSettings = New System.Windows.Forms.ToolStripButton()
        Me.btnVideo = New System.Windows.Forms.ToolStripButton()
        Me.sbMessage = New System.Windows.Forms.StatusStrip()
        Me.lblMessage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.sbProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.splitSecondary = New System.Windows.Forms.SplitContainer()
        Me.txtQuery = New Telerik.WinControls.UI.RadTextBox()
        Me.fpResults = New FarPoint.Win.Spread.FpSpread()
        Me.fpResults_Sheet1 = New FarPoint.Win.Spread.SheetView()
        Me.fpresults2 = New FarPoint.Win.Spread.FpSpread()
        Me.fpresults2_Sheet1 = New FarPoint.Win.Spread.SheetView()
        Me.SplitMain = New System.Windows.Forms.SplitContainer()
        Me.tabstrip = New Telerik.WinControls.UI.RadTabStrip()
        Me.tabViews = New Telerik.WinControls.UI.TabItem()
        Me.treeViews = New Telerik.WinControls.UI.RadTreeView()
        Me.tabTables = New Telerik.WinControls.UI.TabItem()
        Me.chkFrequentlyUsedTables = New System.Windows.Forms.CheckBox()
        Me.treeTables = New Telerik.WinControls.UI.RadTreeView()
        Me.tabQueries = New Telerik.WinControls.UI.TabItem()
        Me.treeQueries = New Telerik.WinControls.UI.RadTreeView()
        Me.dlgSave = New System.Windows.Forms.SaveFileDialog()
        Me.ToolStrip1.SuspendLayout()
        Me.sbMessage.SuspendLayout()
        Me.splitSecondary.Panel1.SuspendLayout()
        Me.splitSecondary.Panel2.SuspendLayout()
        Me.splitSecondary.SuspendLayout()
        CType(Me.txtQuery, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fpResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fpResults_Sheet1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fpresults2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fpresults2_Sheet1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitMain.Panel1.SuspendLayout()
        Me.SplitMain.Panel2.SuspendLayout()
        Me.SplitMain.SuspendLayout()
        CType(Me.tabstrip, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabstrip.SuspendLayout()
        Me.tabViews.ContentPanel.SuspendLayout()
        CType(Me.treeViews, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabTables.ContentPanel.SuspendLayout()
        CType(Me.treeTables, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabQueries.ContentPanel.SuspendLayout()
        CType(Me.treeQueries, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNew, Me.btnRun, Me.btnSaveResults, Me.btnSaveQuery, Me.btnDeleteQueries, Me.btnDesign, Me.btnSettings, Me.btnVideo})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(912, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnNew
        '
        Me.btnNew.Image = CType(resources.GetObject("btnNew.Image"), System.Drawing.Image)
        Me.btnNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(51, 22)
        Me.btnNew.Text = "New"
        '
        'btnRun
        '
        Me.btnRun.Image = CType(resources.GetObject("btnRun.Image"), System.Drawing.Image)
        Me.btnRun.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRun.Name = "btnRun"
        Me.btnRun.Size = New System.Drawing.Size(48, 22)
        Me.btnRun.Text = "Run"
        Me.btnRun.ToolTipText = "Run query"
        Me.btnRun.Visible = False
        '
        'btnSaveResults
        '
        Me.btnSaveResults.Image = CType(resources.GetObject("btnSaveResults.Image"), System.Drawing.Image)
        Me.btnSaveResults.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSaveResults.Name = "btnSaveResults"
        Me.btnSaveResults.Size = New System.Drawing.Size(88, 22)
        Me.btnSaveResults.Text = "Save results"
        Me.btnSaveResults.Visible = False
        '
        'btnSaveQuery
        '
        Me.btnSaveQuery.Image = CType(resources.GetObject("btnSaveQuery.Image"), System.Drawing.Image)
        Me.btnSaveQuery.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSaveQuery.Name = "btnSaveQuery"
        Me.btnSaveQuery.Size = New System.Drawing.Size(84, 22)
        Me.btnSaveQuery.Text = "Save query"
        Me.btnSaveQuery.Visible = False
        '
        'btnDeleteQueries
        '
        Me.btnDeleteQueries.Image = CType(resources.GetObject("btnDeleteQueries.Image"), System.Drawing.Image)
        Me.btnDeleteQueries.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDeleteQueries.Name = "btnDeleteQueries"
        Me.btnDeleteQueries.Size = New System.Drawing.Size(60, 22)
        Me.btnDeleteQueries.Text = "Delete"
        Me.btnDeleteQueries.ToolTipText = "Delete selected query"
        Me.btnDeleteQueries.Visible = False
        '
        'btnDesign
        '
        Me.btnDesign.Image = CType(resources.GetObject("btnDesign.Image"), System.Drawing.Image)
        Me.btnDesign.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDesign.Name = "btnDesign"
        Me.btnDesign.Size = New System.Drawing.Size(111, 22)
        Me.btnDesign.Text = "Report Designer"
        '
        'btnSettings
        '
        Me.btnSettings.Image = CType(resources.GetObject("btnSettings.Image"), System.Drawing.Image)
        Me.btnSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(69, 22)
        Me.btnSettings.Text = "Settings"
        Me.btnSettings.Visible = False
        '
        'btnVideo
        '
        Me.btnVideo.Image = CType(resources.GetObject("btnVideo.Image"), System.Drawing.Image)
        Me.btnVideo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnVideo.Name = "btnVideo"
        Me.btnVideo.Size = New System.Drawing.Size(101, 22)
        Me.btnVideo.Text = "Video Tutorial"
        '
        'sbMessage
        '
        Me.sbMessage.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblMessage, Me.sbProgress})
        Me.sbMessage.Location = New System.Drawing.Point(0, 674)
        Me.sbMessage.Name = "sbMessage"
        Me.sbMessage.Size = New System.Drawing.Size(912, 22)
        Me.sbMessage.TabIndex = 1
        Me.sbMessage.Text = "StatusStrip1"
        '
        'lblMessage
        '
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(897, 17)
        Me.lblMessage.Spring = True
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'sbProgress
        '
        Me.sbProgress.Name = "sbProgress"
        Me.sbProgress.Size = New System.Drawing.Size(200, 16)
        Me.sbProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.sbProgress.Visible = False
        '
        'splitSecondary
        '
        Me.splitSecondary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitSecondary.Location = New System.Drawing.Point(0, 0)
        Me.splitSecondary.Name = "splitSecondary"
        Me.splitSecondary.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitSecondary.Panel1
        '
        Me.splitSecondary.Panel1.Controls.Add(Me.txtQuery)
        '
        'splitSecondary.Panel2
        '
        Me.splitSecondary.Panel2.Controls.Add(Me.fpResults)
        Me.splitSecondary.Panel2.Controls.Add(Me.fpresults2)
        Me.splitSecondary.Size = New System.Drawing.Size(702, 649)
        Me.splitSecondary.SplitterDistance = 122
        Me.splitSecondary.TabIndex = 3
        '
        'txtQuery
        '
        Me.txtQuery.AcceptsReturn = True
        Me.txtQuery.AllowDrop = True
        Me.txtQuery.AllowShowFocusCues = True
        Me.txtQuery.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtQuery.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtQuery.Location = New System.Drawing.Point(0, 0)
        Me.txtQuery.Multiline = True
        Me.txtQuery.Name = "txtQuery"
        Me.txtQuery.RootElement.StretchVertically = True
        Me.txtQuery.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtQuery.Size = New System.Drawing.Size(702, 122)
        Me.txtQuery.TabIndex = 0
        Me.txtQuery.TabStop = False
        '
        'fpResults
        '
        Me.fpResults.AccessibleDescription = "fpResults, Sheet1, Row 0, Column 0, "
        Me.fpResults.BackColor = System.Drawing.SystemColors.Control
        Me.fpResults.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.fpResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fpResults.Location = New System.Drawing.Point(0, 0)
        Me.fpResults.Name = "fpResults"
        Me.fpResults.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fpResults.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.fpResults_Sheet1})
        Me.fpResults.Size = New System.Drawing.Size(702, 523)
        Me.fpResults.TabIndex = 0
        '
        'fpResults_Sheet1
        '
        Me.fpResults_Sheet1.Reset()
        Me.fpResults_Sheet1.SheetName = "Sheet1"
        Me.fpResults_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
        Me.fpResults_Sheet1.GrayAreaBackColor = System.Drawing.Color.Silver
        Me.fpResults_Sheet1.RowHeader.Columns.Default.Resizable = False
        Me.fpResults_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.A1
        '
        'fpresults2
        '
        Me.fpresults2.AccessibleDescription = ""
        Me.fpresults2.Location = New System.Drawing.Point(344, 0)
        Me.fpresults2.Name = "fpresults2"
        Me.fpresults2.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.fpresults2_Sheet1})
        Me.fpresults2.Size = New System.Drawing.Size(352, 520)
        Me.fpresults2.TabIndex = 1
        '
        'fpresults2_Sheet1
        '
        Me.fpresults2_Sheet1.Reset()
        Me.fpresults2_Sheet1.SheetName = "Sheet1"
        '
        'SplitMain
        '
        Me.SplitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitMain.Location = New System.Drawing.Point(0, 25)
        Me.SplitMain.Name = "SplitMain"
        '
        'SplitMain.Panel1
        '
        Me.SplitMain.Panel1.Controls.Add(Me.tabstrip)
        '
        'SplitMain.Panel2
        '
        Me.SplitMain.Panel2.Controls.Add(Me.splitSecondary)
        Me.SplitMain.Size = New System.Drawing.Size(912, 649)
        Me.SplitMain.SplitterDistance = 206
        Me.SplitMain.TabIndex = 4
        '
        'tabstrip
        '
        Me.tabstrip.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.tabstrip.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.tabstrip.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.tabstrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabstrip.Items.AddRange(New Telerik.WinControls.RadItem() {Me.tabViews, Me.tabTables, Me.tabQueries})
        Me.tabstrip.Location = New System.Drawing.Point(0, 0)
        Me.tabstrip.Name = "tabstrip"
        Me.tabstrip.ScrollOffsetStep = 5
        Me.tabstrip.Size = New System.Drawing.Size(206, 649)
        Me.tabstrip.TabIndex = 0
        Me.tabstrip.TabScrollButtonsPosition = Telerik.WinControls.UI.TabScrollButtonsPosition.RightBottom
        Me.tabstrip.Text = "RadTabStrip1"
        Me.tabstrip.Visible = False
        '
        'tabViews
        '
        Me.tabViews.Alignment = System.Drawing.ContentAlignment.BottomLeft
        Me.tabViews.CanFocus = True
        Me.tabViews.Class = "TabItem"
        Me.tabViews.ContentPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tabViews.ContentPanel.CausesValidation = True
        Me.tabViews.ContentPanel.Controls.Add(Me.treeViews)
        Me.tabViews.ContentPanel.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.tabViews.ContentPanel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.tabViews.ContentPanel.Location = New System.Drawing.Point(1, 23)
        Me.tabViews.ContentPanel.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.tabViews.ContentPanel.Size = New System.Drawing.Size(204, 625)
        Me.tabViews.IsSelected = True
        Me.tabViews.Margin = New System.Windows.Forms.Padding(4, 0, 0, 0)
        Me.tabViews.Name = "tabViews"
        Me.tabViews.StretchHorizontally = False
        Me.tabViews.Text = "Views"
        '
        'treeViews
        '
        Me.treeViews.AllowDragDrop = True
        Me.treeViews.AllowDragDropBetweenTreeViews = False
        Me.treeViews.BackColor = System.Drawing.Color.Transparent
        Me.treeViews.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeViews.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.treeViews.Location = New System.Drawing.Point(0, 10)
        Me.treeViews.Name = "treeViews"
        Me.treeViews.Size = New System.Drawing.Size(204, 615)
        Me.treeViews.SpacingBetweenNodes = 3
        Me.treeViews.TabIndex = 1
        Me.treeViews.Text = "RadTreeView1"
        '
        'tabTables
        '
        Me.tabTables.Alignment = System.Drawing.ContentAlignment.BottomLeft
        Me.tabTables.CanFocus = True
        Me.tabTables.Class = "TabItem"
        Me.tabTables.ContentPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tabTables.ContentPanel.CausesValidation = True
        Me.tabTables.ContentPanel.Controls.Add(Me.chkFrequentlyUsedTables)
        Me.tabTables.ContentPanel.Controls.Add(Me.treeTables)
        Me.tabTables.ContentPanel.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.tabTables.ContentPanel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.tabTables.ContentPanel.Location = New System.Drawing.Point(1, 23)
        Me.tabTables.ContentPanel.Padding = New System.Windows.Forms.Padding(0, 25, 0, 10)
        Me.tabTables.ContentPanel.Size = New System.Drawing.Size(204, 625)
        Me.tabTables.Margin = New System.Windows.Forms.Padding(4, 0, 0, 0)
        Me.tabTables.Name = "tabTables"
        Me.tabTables.StretchHorizontally = False
        Me.tabTables.Text = "Tables"
        '
        'chkFrequentlyUsedTables
        '
        Me.chkFrequentlyUsedTables.AutoSize = True
        Me.chkFrequentlyUsedTables.Checked = True
        Me.chkFrequentlyUsedTables.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFrequentlyUsedTables.Location = New System.Drawing.Point(6, 4)
        Me.chkFrequentlyUsedTables.Name = "chkFrequentlyUsedTables"
        Me.chkFrequentlyUsedTables.Size = New System.Drawing.Size(143, 17)
        Me.chkFrequentlyUsedTables.TabIndex = 4
        Me.chkFrequentlyUsedTables.Text = "Frequently used tables"
        Me.chkFrequentlyUsedTables.UseVisualStyleBackColor = True
        '
        'treeTables
        '
        Me.treeTables.AllowDragDrop = True
        Me.treeTables.AllowDragDropBetweenTreeViews = False
        Me.treeTables.BackColor = System.Drawing.Color.Transparent
        Me.treeTables.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeTables.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.treeTables.Location = New System.Drawing.Point(0, 25)
        Me.treeTables.Name = "treeTables"
        Me.treeTables.Size = New System.Drawing.Size(204, 590)
        Me.treeTables.SpacingBetweenNodes = 3
        Me.treeTables.TabIndex = 0
        Me.treeTables.Text = "RadTreeView1"
        '
        'tabQueries
        '
        Me.tabQueries.Alignment = System.Drawing.ContentAlignment.BottomLeft
        Me.tabQueries.CanFocus = True
        Me.tabQueries.Class = "TabItem"
        Me.tabQueries.ContentPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tabQueries.ContentPanel.CausesValidation = True
        Me.tabQueries.ContentPanel.Controls.Add(Me.treeQueries)
        Me.tabQueries.ContentPanel.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.tabQueries.ContentPanel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.tabQueries.ContentPanel.Location = New System.Drawing.Point(1, 23)
        Me.tabQueries.ContentPanel.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.tabQueries.ContentPanel.Size = New System.Drawing.Size(204, 625)
        Me.tabQueries.Margin = New System.Windows.Forms.Padding(4, 0, 0, 0)
        Me.tabQueries.Name = "tabQueries"
        Me.tabQueries.StretchHorizontally = False
        Me.tabQueries.Text = "Queries"
        '
        'treeQueries
        '
        Me.treeQueries.AllowAddNewInContextMenu = True
        Me.treeQueries.AllowDragDrop = True
        Me.treeQueries.AllowDragDropBetweenTreeViews = False
        Me.treeQueries.AllowEdit = True
        Me.treeQueries.BackColor = System.Drawing.Color.Transparent
        Me.treeQueries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeQueries.Font = New System.Drawing.Font("Tahoma", 8.6!)
        Me.treeQueries.Location = New System.Drawing.Point(0, 10)
        Me.treeQueries.Name = "treeQueries"
        Me.treeQueries.ShowItemToolTips = False
        Me.treeQueries.Size = New System.Drawing.Size(204, 615)
        Me.treeQueries.SpacingBetweenNodes = 5
        Me.treeQueries.TabIndex = 1
        Me.treeQueries.Text = "RadTreeView1"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(912, 696)
        Me.Controls.Add(Me.SplitMain)
        Me.Controls.Add(Me.sbMessage)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PDExpress Query (2018.0.0)"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.sbMessage.ResumeLayout(False)
        Me.sbMessage.PerformLayout()
        Me.splitSecondary.Panel1.ResumeLayout(False)
        Me.splitSecondary.Panel1.PerformLayout()
        Me.splitSecondary.Panel2.ResumeLayout(False)
        Me.splitSecondary.ResumeLayout(False)
        CType(Me.txtQuery, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fpResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fpResults_Sheet1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fpresults2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fpresults2_Sheet1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitMain.Panel1.ResumeLayout(False)
        Me.SplitMain.Panel2.ResumeLayout(False)
        Me.SplitMain.ResumeLayout(False)
        CType(Me.tabstrip, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabstrip.ResumeLayout(False)
        Me.tabViews.ContentPanel.ResumeLayout(False)
        CType(Me.treeViews, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabTables.ContentPanel.ResumeLayout(False)
        Me.tabTables.ContentPanel.PerformLayout()
        CType(Me.treeTables, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabQueries.ContentPanel.ResumeLayout(False)
        CType(Me.treeQueries, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRun As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSaveResults As System.Windows.Forms.ToolStripButton
    Friend WithEvents sbMessage As System.Windows.Forms.StatusStrip
    Friend WithEvents lblMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents splitSecondary As System.Windows.Forms.SplitContainer
    Friend WithEvents fpResults As FarPoint.Win.Spread.FpSpread
    Friend WithEvents fpResults_Sheet1 As FarPoint.Win.Spread.SheetView
    Friend WithEvents btnSaveQuery As System.Windows.Forms.ToolStripButton
    Friend WithEvents SplitMain As System.Windows.Forms.SplitContainer
    Friend WithEvents tabstrip As Telerik.WinControls.UI.RadTabStrip
    Friend WithEvents tabQueries As Telerik.WinControls.UI.TabItem
    Friend WithEvents tabViews As Telerik.WinControls.UI.TabItem
    Friend WithEvents tabTables As Telerik.WinControls.UI.TabItem
    Friend WithEvents treeQueries As Telerik.WinControls.UI.RadTreeView
    Friend WithEvents treeViews As Telerik.WinControls.UI.RadTreeView
    Friend WithEvents treeTables As Telerik.WinControls.UI.RadTreeView
    Friend WithEvents sbProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents btnSettings As System.Windows.Forms.ToolStripButton
    Friend WithEvents dlgSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents txtQuery As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents chkFrequentlyUsedTables As System.Windows.Forms.CheckBox
    Friend WithEvents fpresults2 As FarPoint.Win.Spread.FpSpread
    Friend WithEvents fpresults2_Sheet1 As FarPoint.Win.Spread.SheetView
    Friend WithEvents btnDeleteQueries As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnVideo As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDesign As System.Windows.Forms.ToolStripButton

End Class
