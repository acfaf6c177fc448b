<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpload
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpload))
        Me.lblReportName = New System.Windows.Forms.Label()
        Me.label2 = New System.Windows.Forms.Label()
        Me.btnBrowse = New Telerik.WinControls.UI.RadButton()
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog()
        Me.Office2007SilverTheme1 = New Telerik.WinControls.Themes.Office2007SilverTheme()
        Me.lblTemplateFileName = New Telerik.WinControls.UI.RadLabel()
        Me.btnUpload = New Telerik.WinControls.UI.RadButton()
        Me.btnCancel = New Telerik.WinControls.UI.RadButton()
        Me.txtReportName = New Telerik.WinControls.UI.RadTextBox()
        CType(Me.btnBrowse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTemplateFileName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnUpload, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtReportName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblReportName
        '
        Me.lblReportName.AutoSize = True
        Me.lblReportName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportName.Location = New System.Drawing.Point(6, 8)
        Me.lblReportName.Name = "lblReportName"
        Me.lblReportName.Size = New System.Drawing.Size(81, 13)
        Me.lblReportName.TabIndex = 28
        Me.lblReportName.Text = "Report Name"
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label2.Location = New System.Drawing.Point(5, 57)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(161, 13)
        Me.label2.TabIndex = 30
        Me.label2.Text = "Report Template File Name"
        '
        'btnBrowse
        '
        Me.btnBrowse.Image = CType(resources.GetObject("btnBrowse.Image"), System.Drawing.Image)
        Me.btnBrowse.Location = New System.Drawing.Point(8, 72)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(24, 20)
        Me.btnBrowse.TabIndex = 31
        '
        'lblTemplateFileName
        '
        Me.lblTemplateFileName.AutoSize = False
        Me.lblTemplateFileName.BackColor = System.Drawing.Color.Transparent
        Me.lblTemplateFileName.Location = New System.Drawing.Point(32, 72)
        Me.lblTemplateFileName.Name = "lblTemplateFileName"
        Me.lblTemplateFileName.RootElement.StretchHorizontally = True
        Me.lblTemplateFileName.RootElement.StretchVertically = True
        Me.lblTemplateFileName.Size = New System.Drawing.Size(505, 20)
        Me.lblTemplateFileName.TabIndex = 32
        Me.lblTemplateFileName.Text = "(none selected)"
        Me.lblTemplateFileName.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnUpload
        '
        Me.btnUpload.Location = New System.Drawing.Point(352, 104)
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Size = New System.Drawing.Size(88, 24)
        Me.btnUpload.TabIndex = 33
        Me.btnUpload.Text = "Upload"
        Me.btnUpload.ThemeName = "Office2007Silver"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(448, 104)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 24)
        Me.btnCancel.TabIndex = 34
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.ThemeName = "Office2007Silver"
        '
        'txtReportName
        '
        Me.txtReportName.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtReportName.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtReportName.Location = New System.Drawing.Point(8, 24)
        Me.txtReportName.Name = "txtReportName"
        Me.txtReportName.Size = New System.Drawing.Size(528, 20)
        Me.txtReportName.TabIndex = 35
        '
        'frmUpload
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(544, 138)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtReportName)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnUpload)
        Me.Controls.Add(Me.lblTemplateFileName)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.lblReportName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUpload"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Upload Report Template"
        Me.TopMost = True
        CType(Me.btnBrowse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTemplateFileName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnUpload, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtReportName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblReportName As System.Windows.Forms.Label
    Friend WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As Telerik.WinControls.UI.RadButton
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Office2007SilverTheme1 As Telerik.WinControls.Themes.Office2007SilverTheme
    Friend WithEvents lblTemplateFileName As Telerik.WinControls.UI.RadLabel
    Friend WithEvents btnUpload As Telerik.WinControls.UI.RadButton
    Friend WithEvents btnCancel As Telerik.WinControls.UI.RadButton
    Friend WithEvents txtReportName As Telerik.WinControls.UI.RadTextBox
End Class
