<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SquirrelMessageBox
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
        Me.ButtonOKYES = New System.Windows.Forms.Button
        Me.ButtonCANCELNO = New System.Windows.Forms.Button
        Me.TextBoxMessage = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'ButtonOKYES
        '
        Me.ButtonOKYES.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOKYES.Location = New System.Drawing.Point(181, 94)
        Me.ButtonOKYES.Name = "ButtonOKYES"
        Me.ButtonOKYES.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOKYES.TabIndex = 1
        Me.ButtonOKYES.Text = "Button1"
        Me.ButtonOKYES.UseVisualStyleBackColor = True
        '
        'ButtonCANCELNO
        '
        Me.ButtonCANCELNO.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCANCELNO.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCANCELNO.Location = New System.Drawing.Point(262, 94)
        Me.ButtonCANCELNO.Name = "ButtonCANCELNO"
        Me.ButtonCANCELNO.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCANCELNO.TabIndex = 2
        Me.ButtonCANCELNO.Text = "Button2"
        Me.ButtonCANCELNO.UseVisualStyleBackColor = True
        '
        'TextBoxMessage
        '
        Me.TextBoxMessage.BackColor = System.Drawing.Color.White
        Me.TextBoxMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxMessage.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.TextBoxMessage.ForeColor = System.Drawing.Color.Black
        Me.TextBoxMessage.Location = New System.Drawing.Point(-1, -1)
        Me.TextBoxMessage.Margin = New System.Windows.Forms.Padding(8)
        Me.TextBoxMessage.Multiline = True
        Me.TextBoxMessage.Name = "TextBoxMessage"
        Me.TextBoxMessage.ReadOnly = True
        Me.TextBoxMessage.ShortcutsEnabled = False
        Me.TextBoxMessage.Size = New System.Drawing.Size(351, 89)
        Me.TextBoxMessage.TabIndex = 3
        '
        'SquirrelMessageBox
        '
        Me.AcceptButton = Me.ButtonOKYES
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCANCELNO
        Me.ClientSize = New System.Drawing.Size(349, 129)
        Me.Controls.Add(Me.TextBoxMessage)
        Me.Controls.Add(Me.ButtonCANCELNO)
        Me.Controls.Add(Me.ButtonOKYES)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SquirrelMessageBox"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SquirrelMessageBox"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonOKYES As System.Windows.Forms.Button
    Friend WithEvents ButtonCANCELNO As System.Windows.Forms.Button
    Friend WithEvents TextBoxMessage As System.Windows.Forms.TextBox
End Class
