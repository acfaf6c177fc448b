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
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblServer = New System.Windows.Forms.Label
        Me.Office2007SilverTheme1 = New Telerik.WinControls.Themes.Office2007SilverTheme
        Me.btnSave = New Telerik.WinControls.UI.RadButton
        Me.btnCancel = New Telerik.WinControls.UI.RadButton
        Me.txtServer = New Telerik.WinControls.UI.RadTextBox
        Me.txtDatabase = New Telerik.WinControls.UI.RadTextBox
        Me.txtSQLLoginID = New Telerik.WinControls.UI.RadTextBox
        Me.txtSQLLoginPassword = New Telerik.WinControls.UI.RadTextBox
        CType(Me.btnSave, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtServer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatabase, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSQLLoginID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSQLLoginPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(48, 95)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 13)
        Me.Label2.TabIndex = 38
        Me.Label2.Text = "SQL Password:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(54, 68)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 13)
        Me.Label1.TabIndex = 37
        Me.Label1.Text = "SQL Login ID:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(17, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(111, 13)
        Me.Label3.TabIndex = 39
        Me.Label3.Text = "SQL Database Name:"
        '
        'lblServer
        '
        Me.lblServer.AutoSize = True
        Me.lblServer.Location = New System.Drawing.Point(7, 14)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(121, 13)
        Me.lblServer.TabIndex = 35
        Me.lblServer.Text = "SQL Server Name or IP:"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(240, 120)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(72, 24)
        Me.btnSave.TabIndex = 40
        Me.btnSave.Text = "Save"
        Me.btnSave.ThemeName = "Office2007Silver"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(320, 120)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 24)
        Me.btnCancel.TabIndex = 41
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.ThemeName = "Office2007Silver"
        '
        'txtServer
        '
        Me.txtServer.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtServer.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtServer.Location = New System.Drawing.Point(136, 10)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(256, 20)
        Me.txtServer.TabIndex = 42
        '
        'txtDatabase
        '
        Me.txtDatabase.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtDatabase.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtDatabase.Location = New System.Drawing.Point(136, 36)
        Me.txtDatabase.Name = "txtDatabase"
        Me.txtDatabase.Size = New System.Drawing.Size(256, 20)
        Me.txtDatabase.TabIndex = 43
        '
        'txtSQLLoginID
        '
        Me.txtSQLLoginID.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtSQLLoginID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtSQLLoginID.Location = New System.Drawing.Point(136, 64)
        Me.txtSQLLoginID.Name = "txtSQLLoginID"
        Me.txtSQLLoginID.Size = New System.Drawing.Size(256, 20)
        Me.txtSQLLoginID.TabIndex = 44
        '
        'txtSQLLoginPassword
        '
        Me.txtSQLLoginPassword.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtSQLLoginPassword.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtSQLLoginPassword.Location = New System.Drawing.Point(136, 91)
        Me.txtSQLLoginPassword.Name = "txtSQLLoginPassword"
        Me.txtSQLLoginPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSQLLoginPassword.Size = New System.Drawing.Size(256, 20)
        Me.txtSQLLoginPassword.TabIndex = 45
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(402, 157)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtSQLLoginPassword)
        Me.Controls.Add(Me.txtSQLLoginID)
        Me.Controls.Add(Me.txtDatabase)
        Me.Controls.Add(Me.txtServer)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblServer)
        Me.Name = "frmSettings"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        Me.TopMost = True
        CType(Me.btnSave, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtServer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatabase, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSQLLoginID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSQLLoginPassword, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents Office2007SilverTheme1 As Telerik.WinControls.Themes.Office2007SilverTheme
    Friend WithEvents btnSave As Telerik.WinControls.UI.RadButton
    Friend WithEvents btnCancel As Telerik.WinControls.UI.RadButton
    Friend WithEvents txtServer As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents txtDatabase As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents txtSQLLoginID As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents txtSQLLoginPassword As Telerik.WinControls.UI.RadTextBox
End Class
