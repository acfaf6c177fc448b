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
        Me.Office2007SilverTheme1 = New Telerik.WinControls.Themes.Office2007SilverTheme()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboIDField = New System.Windows.Forms.ComboBox()
        Me.txtOldID = New Telerik.WinControls.UI.RadTextBox()
        Me.txtNewID = New Telerik.WinControls.UI.RadTextBox()
        Me.btnChange = New Telerik.WinControls.UI.RadButton()
        Me.lstResults = New System.Windows.Forms.ListBox()
        CType(Me.txtOldID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNewID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnChange, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(47, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ID Field:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Old ID:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(47, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "New ID:"
        '
        'cboIDField
        '
        Me.cboIDField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboIDField.Location = New System.Drawing.Point(75, 12)
        Me.cboIDField.Name = "cboIDField"
        Me.cboIDField.Size = New System.Drawing.Size(317, 21)
        Me.cboIDField.TabIndex = 1
        '
        'txtOldID
        '
        Me.txtOldID.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtOldID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtOldID.Location = New System.Drawing.Point(75, 38)
        Me.txtOldID.Name = "txtOldID"
        Me.txtOldID.Size = New System.Drawing.Size(160, 20)
        Me.txtOldID.TabIndex = 3
        '
        'txtNewID
        '
        Me.txtNewID.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtNewID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtNewID.Location = New System.Drawing.Point(75, 64)
        Me.txtNewID.Name = "txtNewID"
        Me.txtNewID.Size = New System.Drawing.Size(160, 20)
        Me.txtNewID.TabIndex = 5
        '
        'btnChange
        '
        Me.btnChange.Location = New System.Drawing.Point(317, 62)
        Me.btnChange.Name = "btnChange"
        Me.btnChange.Size = New System.Drawing.Size(75, 24)
        Me.btnChange.TabIndex = 6
        Me.btnChange.Text = "Change"
        Me.btnChange.ThemeName = "Office2007Silver"
        '
        'lstResults
        '
        Me.lstResults.Location = New System.Drawing.Point(12, 96)
        Me.lstResults.Name = "lstResults"
        Me.lstResults.Size = New System.Drawing.Size(380, 160)
        Me.lstResults.TabIndex = 7
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(404, 268)
        Me.Controls.Add(Me.lstResults)
        Me.Controls.Add(Me.btnChange)
        Me.Controls.Add(Me.txtNewID)
        Me.Controls.Add(Me.txtOldID)
        Me.Controls.Add(Me.cboIDField)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mass Change ID"
        CType(Me.txtOldID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNewID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnChange, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Office2007SilverTheme1 As Telerik.WinControls.Themes.Office2007SilverTheme
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboIDField As System.Windows.Forms.ComboBox
    Friend WithEvents txtOldID As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents txtNewID As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents btnChange As Telerik.WinControls.UI.RadButton
    Friend WithEvents lstResults As System.Windows.Forms.ListBox
End Class
