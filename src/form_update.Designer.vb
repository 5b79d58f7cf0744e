Partial Public Class form_update
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents button_cancel As System.Windows.Forms.Button
    Friend WithEvents button_update As System.Windows.Forms.Button
    Friend WithEvents label_update As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.button_cancel = New System.Windows.Forms.Button
        Me.button_update = New System.Windows.Forms.Button
        Me.label_update = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'button_cancel
        '
        Me.button_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.button_cancel.Location = New System.Drawing.Point(205, 68)
        Me.button_cancel.Name = "button_cancel"
        Me.button_cancel.Size = New System.Drawing.Size(75, 23)
        Me.button_cancel.TabIndex = 0
        Me.button_cancel.Text = "Cancel"
        Me.button_cancel.UseVisualStyleBackColor = True
        '
        'button_update
        '
        Me.button_update.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.button_update.Enabled = False
        Me.button_update.Location = New System.Drawing.Point(124, 68)
        Me.button_update.Name = "button_update"
        Me.button_update.Size = New System.Drawing.Size(75, 23)
        Me.button_update.TabIndex = 1
        Me.button_update.Text = "Update"
        Me.button_update.UseVisualStyleBackColor = True
        '
        'label_update
        '
        Me.label_update.Location = New System.Drawing.Point(12, 9)
        Me.label_update.Name = "label_update"
        Me.label_update.Size = New System.Drawing.Size(268, 37)
        Me.label_update.TabIndex = 2
        Me.label_update.Text = "Update Information"
        '
        'form_update
        '
        Me.ClientSize = New System.Drawing.Size(292, 103)
        Me.Controls.Add(Me.label_update)
        Me.Controls.Add(Me.button_update)
        Me.Controls.Add(Me.button_cancel)
        Me.Name = "form_update"
        Me.Text = "Check for Updates"
        Me.ResumeLayout(False)

    End Sub
End Class
