<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblServer = New System.Windows.Forms.Label()
        Me.txtServer = New Telerik.WinControls.UI.RadTextBox()
        Me.txtDatabase = New Telerik.WinControls.UI.RadTextBox()
        Me.txtSQLLoginID = New Telerik.WinControls.UI.RadTextBox()
        Me.txtSQLLoginPassword = New Telerik.WinControls.UI.RadTextBox()
        Me.btnSave = New Telerik.WinControls.UI.RadButton()
        Me.btnCancel = New Telerik.WinControls.UI.RadButton()
        CType(Me.txtServer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatabase, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSQLLoginID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSQLLoginPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnSave, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(50, 92)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 13)
        Me.Label2.TabIndex = 34
        Me.Label2.Text = "SQL Password:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(56, 66)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 13)
        Me.Label1.TabIndex = 33
        Me.Label1.Text = "SQL Login ID:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(19, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(111, 13)
        Me.Label3.TabIndex = 35
        Me.Label3.Text = "SQL Database Name:"
        '
        'lblServer
        '
        Me.lblServer.AutoSize = True
        Me.lblServer.Location = New System.Drawing.Point(9, 14)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(121, 13)
        Me.lblServer.TabIndex = 32
        Me.lblServer.Text = "SQL Server Name or IP:"
        '
        'txtServer
        '
        Me.txtServer.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtServer.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtServer.Location = New System.Drawing.Point(137, 10)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(256, 20)
        Me.txtServer.TabIndex = 36
        '
        'txtDatabase
        '
        Me.txtDatabase.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtDatabase.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtDatabase.Location = New System.Drawing.Point(137, 36)
        Me.txtDatabase.Name = "txtDatabase"
        Me.txtDatabase.Size = New System.Drawing.Size(256, 20)
        Me.txtDatabase.TabIndex = 37
        '
        'txtSQLLoginID
        '
        Me.txtSQLLoginID.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtSQLLoginID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtSQLLoginID.Location = New System.Drawing.Point(137, 62)
        Me.txtSQLLoginID.Name = "txtSQLLoginID"
        Me.txtSQLLoginID.Size = New System.Drawing.Size(256, 20)
        Me.txtSQLLoginID.TabIndex = 38
        '
        'txtSQLLoginPassword
        '
        Me.txtSQLLoginPassword.AcceptsReturn = True
        Me.txtSQLLoginPassword.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtSQLLoginPassword.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtSQLLoginPassword.Location = New System.Drawing.Point(137, 88)
        Me.txtSQLLoginPassword.Name = "txtSQLLoginPassword"
        Me.txtSQLLoginPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSQLLoginPassword.Size = New System.Drawing.Size(256, 20)
        Me.txtSQLLoginPassword.TabIndex = 38
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(237, 120)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 24)
        Me.btnSave.TabIndex = 41
        Me.btnSave.Text = "Save"
        Me.btnSave.ThemeName = "Office2007Silver"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(321, 120)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 24)
        Me.btnCancel.TabIndex = 42
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.ThemeName = "Office2007Silver"
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(404, 159)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.txtSQLLoginPassword)
        Me.Controls.Add(Me.txtSQLLoginID)
        Me.Controls.Add(Me.txtDatabase)
        Me.Controls.Add(Me.txtServer)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblServer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        Me.TopMost = True
        CType(Me.txtServer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatabase, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSQLLoginID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSQLLoginPassword, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnSave, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Office2007SilverTheme1 As Telerik.WinControls.Themes.Office2007SilverTheme
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents txtServer As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents txtDatabase As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents txtSQLLoginID As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents txtSQLLoginPassword As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents btnSave As Telerik.WinControls.UI.RadButton
    Friend WithEvents btnCancel As Telerik.WinControls.UI.RadButton
End Class
