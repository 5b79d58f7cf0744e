Partial Class form_about
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents button_ok As System.Windows.Forms.Button
    Friend WithEvents lbl_version As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbl_copyright As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.button_ok = New System.Windows.Forms.Button
        Me.lbl_copyright = New System.Windows.Forms.Label
        Me.lbl_version = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'button_ok
        '
        Me.button_ok.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.button_ok.Location = New System.Drawing.Point(96, 112)
        Me.button_ok.Name = "button_ok"
        Me.button_ok.Size = New System.Drawing.Size(108, 24)
        Me.button_ok.TabIndex = 0
        Me.button_ok.Text = "&OK"
        '
        'lbl_copyright
        '
        Me.lbl_copyright.Location = New System.Drawing.Point(8, 8)
        Me.lbl_copyright.Name = "lbl_copyright"
        Me.lbl_copyright.Size = New System.Drawing.Size(280, 16)
        Me.lbl_copyright.TabIndex = 1
        Me.lbl_copyright.Text = "Copyright 2003-2011 Example Vendor"
        '
        'lbl_version
        '
        Me.lbl_version.Location = New System.Drawing.Point(80, 32)
        Me.lbl_version.Name = "lbl_version"
        Me.lbl_version.Size = New System.Drawing.Size(192, 16)
        Me.lbl_version.TabIndex = 2
        Me.lbl_version.Text = "3.2.20"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 32)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 16)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Version"
        '
        'form_about
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(296, 142)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label3, Me.lbl_version, Me.lbl_copyright, Me.button_ok})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "form_about"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "About SELSAVIO Viewer..."
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
