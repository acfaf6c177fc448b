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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblServer = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Office2007SilverTheme1 = New Telerik.WinControls.Themes.Office2007SilverTheme()
        Me.btnCancel = New Telerik.WinControls.UI.RadButton()
        Me.btnSave = New Telerik.WinControls.UI.RadButton()
        Me.txtSQLLoginPassword = New Telerik.WinControls.UI.RadTextBox()
        Me.txtSQLLoginID = New Telerik.WinControls.UI.RadTextBox()
        Me.txtDatabase = New Telerik.WinControls.UI.RadTextBox()
        Me.txtServer = New Telerik.WinControls.UI.RadTextBox()
        Me.txtODBCDSN = New Telerik.WinControls.UI.RadTextBox()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnSave, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSQLLoginPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSQLLoginID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatabase, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtServer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtODBCDSN, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(50, 98)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 13)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "SQL Password:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(56, 72)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 13)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "SQL Login ID:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(19, 46)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(111, 13)
        Me.Label3.TabIndex = 29
        Me.Label3.Text = "SQL Database Name:"
        '
        'lblServer
        '
        Me.lblServer.AutoSize = True
        Me.lblServer.Location = New System.Drawing.Point(9, 20)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(121, 13)
        Me.lblServer.TabIndex = 25
        Me.lblServer.Text = "SQL Server Name or IP:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(25, 124)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(105, 13)
        Me.Label4.TabIndex = 30
        Me.Label4.Text = "*Report ODBC DSN:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(24, 152)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(356, 26)
        Me.Label5.TabIndex = 31
        Me.Label5.Text = "*This is the ODBC System DSN that will be used to access the PDExpress" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "database in" & _
            " order to generate the report."
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(320, 184)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 24)
        Me.btnCancel.TabIndex = 43
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.ThemeName = "Office2007Silver"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(240, 184)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(72, 24)
        Me.btnSave.TabIndex = 42
        Me.btnSave.Text = "Save"
        Me.btnSave.ThemeName = "Office2007Silver"
        '
        'txtSQLLoginPassword
        '
        Me.txtSQLLoginPassword.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtSQLLoginPassword.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtSQLLoginPassword.Location = New System.Drawing.Point(136, 94)
        Me.txtSQLLoginPassword.Name = "txtSQLLoginPassword"
        Me.txtSQLLoginPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSQLLoginPassword.Size = New System.Drawing.Size(256, 20)
        Me.txtSQLLoginPassword.TabIndex = 49
        '
        'txtSQLLoginID
        '
        Me.txtSQLLoginID.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtSQLLoginID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtSQLLoginID.Location = New System.Drawing.Point(136, 68)
        Me.txtSQLLoginID.Name = "txtSQLLoginID"
        Me.txtSQLLoginID.Size = New System.Drawing.Size(256, 20)
        Me.txtSQLLoginID.TabIndex = 48
        '
        'txtDatabase
        '
        Me.txtDatabase.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtDatabase.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtDatabase.Location = New System.Drawing.Point(136, 42)
        Me.txtDatabase.Name = "txtDatabase"
        Me.txtDatabase.Size = New System.Drawing.Size(256, 20)
        Me.txtDatabase.TabIndex = 47
        '
        'txtServer
        '
        Me.txtServer.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtServer.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtServer.Location = New System.Drawing.Point(136, 16)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(256, 20)
        Me.txtServer.TabIndex = 46
        '
        'txtODBCDSN
        '
        Me.txtODBCDSN.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        Me.txtODBCDSN.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.txtODBCDSN.Location = New System.Drawing.Point(136, 120)
        Me.txtODBCDSN.Name = "txtODBCDSN"
        Me.txtODBCDSN.Size = New System.Drawing.Size(256, 20)
        Me.txtODBCDSN.TabIndex = 50
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(405, 219)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtODBCDSN)
        Me.Controls.Add(Me.txtSQLLoginPassword)
        Me.Controls.Add(Me.txtSQLLoginID)
        Me.Controls.Add(Me.txtDatabase)
        Me.Controls.Add(Me.txtServer)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblServer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        Me.TopMost = True
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnSave, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSQLLoginPassword, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSQLLoginID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatabase, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtServer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtODBCDSN, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Office2007SilverTheme1 As Telerik.WinControls.Themes.Office2007SilverTheme
    Friend WithEvents btnCancel As Telerik.WinControls.UI.RadButton
    Friend WithEvents btnSave As Telerik.WinControls.UI.RadButton
    Friend WithEvents txtSQLLoginPassword As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents txtSQLLoginID As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents txtDatabase As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents txtServer As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents txtODBCDSN As Telerik.WinControls.UI.RadTextBox

End Class
