Partial Class form_gps
    Inherits System.Windows.Forms.Form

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
    Friend WithEvents WebBrowser As Browser
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.WebBrowser = New zalratix.Browser
        Me.SuspendLayout()
        '
        'WebBrowser
        '
        Me.WebBrowser.AllowWebBrowserDrop = False
        Me.WebBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser.IsWebBrowserContextMenuEnabled = False
        Me.WebBrowser.Location = New System.Drawing.Point(0, 0)
        Me.WebBrowser.Name = "WebBrowser"
        Me.WebBrowser.ScrollBarsEnabled = False
        Me.WebBrowser.Size = New System.Drawing.Size(696, 677)
        Me.WebBrowser.TabIndex = 0
        '
        'form_gps
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(696, 677)
        Me.Controls.Add(Me.WebBrowser)
        Me.MinimumSize = New System.Drawing.Size(640, 480)
        Me.Name = "form_gps"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "GPS Map"
        Me.ResumeLayout(False)

    End Sub

End Class
