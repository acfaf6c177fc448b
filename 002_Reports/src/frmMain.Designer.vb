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
    Me.btnRun = New System.Windows.Forms.ToolStripButton()
    Me.btnRefresh = New System.Windows.Forms.ToolStripButton()
    Me.btnUpload = New System.Windows.Forms.ToolStripButton()
    Me.btnDownload = New System.Windows.Forms.ToolStripButton()
    Me.btnDelete = New System.Windows.Forms.ToolStripButton()
    Me.btnSettings = New System.Windows.Forms.ToolStripButton()
    Me.btnVideo = New System.Windows.Forms.ToolStripButton()
    Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
    Me.lblMessage = New System.Windows.Forms.ToolStripStatusLabel()
    Me.sbProgress = New System.Windows.Forms.ToolStripProgressBar()
    Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
    Me.treeReports = New Telerik.WinControls.UI.RadTreeView()
    Me.crViewer = New CrystalDecisions.Windows.Forms.CrystalReportViewer()
    Me.dlgSave = New System.Windows.Forms.SaveFileDialog()
    Me.ToolStrip1.SuspendLayout()
    Me.StatusStrip1.SuspendLayout()
    Me.SplitContainer1.Panel1.SuspendLayout()
    Me.SplitContainer1.Panel2.SuspendLayout()
    Me.SplitContainer1.SuspendLayout()
    CType(Me.treeReports, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'ToolStrip1
    '
    Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnRun, Me.btnRefresh, Me.btnUpload, Me.btnDownload, Me.btnDelete, Me.btnSettings, Me.btnVideo})
    Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
    Me.ToolStrip1.Name = "ToolStrip1"
    Me.ToolStrip1.Size = New System.Drawing.Size(912, 25)
    Me.ToolStrip1.TabIndex = 0
    Me.ToolStrip1.Text = "ToolStrip1"
    '
    'btnRun
    '
    Me.btnRun.Image = CType(resources.GetObject("btnRun.Image"), System.Drawing.Image)
    Me.btnRun.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.btnRun.Name = "btnRun"
    Me.btnRun.Size = New System.Drawing.Size(48, 22)
    Me.btnRun.Text = "Run"
    Me.btnRun.ToolTipText = "Run"
    '
    'btnRefresh
    '
    Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
    Me.btnRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.btnRefresh.Name = "btnRefresh"
    Me.btnRefresh.Size = New System.Drawing.Size(66, 22)
    Me.btnRefresh.Text = "Refresh"
    Me.btnRefresh.ToolTipText = "Refresh report list"
    '
    'btnUpload
    '
    Me.btnUpload.Image = CType(resources.GetObject("btnUpload.Image"), System.Drawing.Image)
    Me.btnUpload.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.btnUpload.Name = "btnUpload"
    Me.btnUpload.Size = New System.Drawing.Size(65, 22)
    Me.btnUpload.Text = "Upload"
    Me.btnUpload.ToolTipText = "Upload report template"
    '
    'btnDownload
    '
    Me.btnDownload.Image = CType(resources.GetObject("btnDownload.Image"), System.Drawing.Image)
    Me.btnDownload.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.btnDownload.Name = "btnDownload"
    Me.btnDownload.Size = New System.Drawing.Size(81, 22)
    Me.btnDownload.Text = "Download"
    Me.btnDownload.ToolTipText = "Download report template"
    Me.btnDownload.Visible = False
    '
    'btnDelete
    '
    Me.btnDelete.Image = CType(resources.GetObject("btnDelete.Image"), System.Drawing.Image)
    Me.btnDelete.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.btnDelete.Name = "btnDelete"
    Me.btnDelete.Size = New System.Drawing.Size(60, 22)
    Me.btnDelete.Text = "Delete"
    Me.btnDelete.ToolTipText = "Delete selected report access"
    Me.btnDelete.Visible = False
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
    'StatusStrip1
    '
    Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblMessage, Me.sbProgress})
    Me.StatusStrip1.Location = New System.Drawing.Point(0, 674)
    Me.StatusStrip1.Name = "StatusStrip1"
    Me.StatusStrip1.Size = New System.Drawing.Size(912, 22)
    Me.StatusStrip1.TabIndex = 1
    Me.StatusStrip1.Text = "StatusStrip1"
    '
    'lblMessage
    '
    Me.lblMessage.Name = "lblMessage"
    Me.lblMessage.Size = New System.Drawing.Size(695, 17)
    Me.lblMessage.Spring = True
    Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'sbProgress
    '
    Me.sbProgress.Name = "sbProgress"
    Me.sbProgress.Size = New System.Drawing.Size(200, 16)
    Me.sbProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
    '
    'SplitContainer1
    '
    Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SplitContainer1.Location = New System.Drawing.Point(0, 25)
    Me.SplitContainer1.Name = "SplitContainer1"
    '
    'SplitContainer1.Panel1
    '
    Me.SplitContainer1.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.SplitContainer1.Panel1.Controls.Add(Me.treeReports)
    Me.SplitContainer1.Panel1.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
    '
    'SplitContainer1.Panel2
    '
    Me.SplitContainer1.Panel2.BackColor = System.Drawing.Color.White
    Me.SplitContainer1.Panel2.Controls.Add(Me.crViewer)
    Me.SplitContainer1.Size = New System.Drawing.Size(912, 649)
    Me.SplitContainer1.SplitterDistance = 260
    Me.SplitContainer1.TabIndex = 2
    '
    'treeReports
    '
    Me.treeReports.AllowDragDrop = True
    Me.treeReports.AllowDragDropBetweenTreeViews = False
    Me.treeReports.AllowDrop = True
    Me.treeReports.BackColor = System.Drawing.Color.Transparent
    Me.treeReports.Dock = System.Windows.Forms.DockStyle.Fill
    Me.treeReports.Font = New System.Drawing.Font("Tahoma", 8.6!)
    Me.treeReports.Location = New System.Drawing.Point(0, 10)
    Me.treeReports.Name = "treeReports"
    Me.treeReports.Size = New System.Drawing.Size(256, 635)
    Me.treeReports.SpacingBetweenNodes = 3
    Me.treeReports.TabIndex = 0
    Me.treeReports.Text = "RadTreeView1"
    '
    'crViewer
    '
    Me.crViewer.ActiveViewIndex = -1
    Me.crViewer.AllowDrop = True
    Me.crViewer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.crViewer.DisplayGroupTree = False
    Me.crViewer.Dock = System.Windows.Forms.DockStyle.Fill
    Me.crViewer.Location = New System.Drawing.Point(0, 0)
    Me.crViewer.Name = "crViewer"
    Me.crViewer.SelectionFormula = ""
    Me.crViewer.Size = New System.Drawing.Size(644, 645)
    Me.crViewer.TabIndex = 0
    Me.crViewer.ViewTimeSelectionFormula = ""
    Me.crViewer.Visible = False
    '
    'dlgSave
    '
    Me.dlgSave.Title = "Download Report Template"
    '
    'frmMain
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(912, 696)
    Me.Controls.Add(Me.SplitContainer1)
    Me.Controls.Add(Me.StatusStrip1)
    Me.Controls.Add(Me.ToolStrip1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "frmMain"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "PDExpress Reports (2018.0.0)"
    Me.ToolStrip1.ResumeLayout(False)
    Me.ToolStrip1.PerformLayout()
    Me.StatusStrip1.ResumeLayout(False)
    Me.StatusStrip1.PerformLayout()
    Me.SplitContainer1.Panel1.ResumeLayout(False)
    Me.SplitContainer1.Panel2.ResumeLayout(False)
    Me.SplitContainer1.ResumeLayout(False)
    CType(Me.treeReports, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnRun As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnUpload As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDownload As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSettings As System.Windows.Forms.ToolStripButton
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents sbProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents dlgSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents btnVideo As System.Windows.Forms.ToolStripButton
    Private WithEvents treeReports As Telerik.WinControls.UI.RadTreeView
  Private WithEvents crViewer As CrystalDecisions.Windows.Forms.CrystalReportViewer

End Class
