Partial Class MotionGrid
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

    Friend WithEvents grid As System.Windows.Forms.PictureBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.grid = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'grid
        '
        Me.grid.BackColor = System.Drawing.Color.Black
        Me.grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grid.Name = "grid"
        Me.grid.Size = New System.Drawing.Size(150, 150)
        Me.grid.TabIndex = 0
        Me.grid.TabStop = False
        '
        'MotionGrid
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.grid})
        Me.Name = "MotionGrid"
        Me.ResumeLayout(False)

    End Sub

End Class
