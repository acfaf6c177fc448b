<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSave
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PrintControl1 = New DevExpress.XtraPrinting.Control.PrintControl()
        Me.rbSaveas = New System.Windows.Forms.RadioButton()
        Me.rbSave = New System.Windows.Forms.RadioButton()
        Me.txtReportName = New System.Windows.Forms.TextBox()
        Me.btnSave = New Telerik.WinControls.UI.RadButton()
        Me.btnCancel = New Telerik.WinControls.UI.RadButton()
        Me.Panel1.SuspendLayout()
        CType(Me.btnSave, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PrintControl1)
        Me.Panel1.Controls.Add(Me.rbSaveas)
        Me.Panel1.Controls.Add(Me.rbSave)
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(234, 22)
        Me.Panel1.TabIndex = 0
        '
        'PrintControl1
        '
        Me.PrintControl1.BackColor = System.Drawing.Color.Empty
        Me.PrintControl1.ForeColor = System.Drawing.Color.Empty
        Me.PrintControl1.IsMetric = False
        Me.PrintControl1.Location = New System.Drawing.Point(128, 115)
        Me.PrintControl1.Name = "PrintControl1"
        Me.PrintControl1.Size = New System.Drawing.Size(455, 244)
        Me.PrintControl1.TabIndex = 2
        Me.PrintControl1.TooltipFont = New System.Drawing.Font("Tahoma", 8.25!)
        '
        'rbSaveas
        '
        Me.rbSaveas.AutoSize = True
        Me.rbSaveas.Location = New System.Drawing.Point(64, 0)
        Me.rbSaveas.Name = "rbSaveas"
        Me.rbSaveas.Size = New System.Drawing.Size(76, 17)
        Me.rbSaveas.TabIndex = 1
        Me.rbSaveas.Text = "Save as ..."
        Me.rbSaveas.UseVisualStyleBackColor = True
        '
        'rbSave
        '
        Me.rbSave.AutoSize = True
        Me.rbSave.Checked = True
        Me.rbSave.Location = New System.Drawing.Point(0, 0)
        Me.rbSave.Name = "rbSave"
        Me.rbSave.Size = New System.Drawing.Size(50, 17)
        Me.rbSave.TabIndex = 0
        Me.rbSave.TabStop = True
        Me.rbSave.Text = "Save"
        Me.rbSave.UseVisualStyleBackColor = True
        '
        'txtReportName
        '
        Me.txtReportName.Enabled = False
        Me.txtReportName.Location = New System.Drawing.Point(12, 35)
        Me.txtReportName.MaxLength = 75
        Me.txtReportName.Name = "txtReportName"
        Me.txtReportName.Size = New System.Drawing.Size(540, 20)
        Me.txtReportName.TabIndex = 1
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(396, 65)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "Save"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(477, 65)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        '
        'frmSave
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(569, 100)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.txtReportName)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "frmSave"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Save Report"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.btnSave, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rbSaveas As System.Windows.Forms.RadioButton
    Friend WithEvents rbSave As System.Windows.Forms.RadioButton
    Friend WithEvents txtReportName As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As Telerik.WinControls.UI.RadButton
    Friend WithEvents btnCancel As Telerik.WinControls.UI.RadButton
    Friend WithEvents PrintControl1 As DevExpress.XtraPrinting.Control.PrintControl
End Class
