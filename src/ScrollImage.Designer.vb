<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScrollImage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
    Friend WithEvents image_scroll_x As System.Windows.Forms.HScrollBar
    Friend WithEvents image_scroll_y As System.Windows.Forms.VScrollBar
    Friend WithEvents image_panel As zalratix.clear_panel
    Friend WithEvents scroll_timer As System.Windows.Forms.Timer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.image_scroll_x = New System.Windows.Forms.HScrollBar
        Me.image_scroll_y = New System.Windows.Forms.VScrollBar
        Me.image_panel = New zalratix.clear_panel
        Me.scroll_timer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'image_scroll_x
        '
        Me.image_scroll_x.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.image_scroll_x.Location = New System.Drawing.Point(0, 104)
        Me.image_scroll_x.Name = "image_scroll_x"
        Me.image_scroll_x.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.image_scroll_x.Size = New System.Drawing.Size(248, 16)
        Me.image_scroll_x.TabIndex = 0
        '
        'image_scroll_y
        '
        Me.image_scroll_y.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.image_scroll_y.Location = New System.Drawing.Point(248, 0)
        Me.image_scroll_y.Name = "image_scroll_y"
        Me.image_scroll_y.Size = New System.Drawing.Size(16, 104)
        Me.image_scroll_y.TabIndex = 1
        '
        'image_panel
        '
        Me.image_panel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.image_panel.Name = "image_panel"
        Me.image_panel.Size = New System.Drawing.Size(248, 104)
        Me.image_panel.TabIndex = 2
        '
        'scroll_timer
        '
        Me.scroll_timer.Interval = 200
        '
        'ScrollImage
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.image_panel, Me.image_scroll_y, Me.image_scroll_x})
        Me.Name = "ScrollImage"
        Me.Size = New System.Drawing.Size(264, 120)
        Me.ResumeLayout(False)

    End Sub

End Class
