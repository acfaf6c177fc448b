<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMap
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
        Me.rbMap = New System.Windows.Forms.RadioButton
        Me.rbClear = New System.Windows.Forms.RadioButton
        Me.cUnmappedFields = New System.Windows.Forms.ComboBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'rbMap
        '
        Me.rbMap.AutoSize = True
        Me.rbMap.Location = New System.Drawing.Point(17, 16)
        Me.rbMap.Name = "rbMap"
        Me.rbMap.Size = New System.Drawing.Size(278, 17)
        Me.rbMap.TabIndex = 0
        Me.rbMap.TabStop = True
        Me.rbMap.Text = "Map selected column to the following unmapped field:"
        Me.rbMap.UseVisualStyleBackColor = True
        '
        'rbClear
        '
        Me.rbClear.AutoSize = True
        Me.rbClear.Location = New System.Drawing.Point(17, 80)
        Me.rbClear.Name = "rbClear"
        Me.rbClear.Size = New System.Drawing.Size(114, 17)
        Me.rbClear.TabIndex = 1
        Me.rbClear.TabStop = True
        Me.rbClear.Text = "Clear field mapping"
        Me.rbClear.UseVisualStyleBackColor = True
        '
        'cUnmappedFields
        '
        Me.cUnmappedFields.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cUnmappedFields.FormattingEnabled = True
        Me.cUnmappedFields.Location = New System.Drawing.Point(37, 46)
        Me.cUnmappedFields.Name = "cUnmappedFields"
        Me.cUnmappedFields.Size = New System.Drawing.Size(293, 21)
        Me.cUnmappedFields.TabIndex = 2
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(178, 116)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(257, 115)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmMap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(340, 149)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.cUnmappedFields)
        Me.Controls.Add(Me.rbClear)
        Me.Controls.Add(Me.rbMap)
        Me.Name = "frmMap"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Map Field"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rbMap As System.Windows.Forms.RadioButton
    Friend WithEvents rbClear As System.Windows.Forms.RadioButton
    Friend WithEvents cUnmappedFields As System.Windows.Forms.ComboBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
