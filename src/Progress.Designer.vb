Partial Public Class Progress
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents cmd_cancel As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents ProgLabel As System.Windows.Forms.Label
    Friend WithEvents lbl_eta As System.Windows.Forms.Label
    Friend WithEvents ProgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ErrMsgPanel As System.Windows.Forms.Panel
    Friend WithEvents ProgPanel As System.Windows.Forms.Panel
    Friend WithEvents ErrMsgList As System.Windows.Forms.ListBox
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Progress))
        Me.cmd_cancel = New System.Windows.Forms.Button
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.ErrMsgPanel = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.ProgPanel = New System.Windows.Forms.Panel
        Me.lbl_eta = New System.Windows.Forms.Label
        Me.ProgBar = New System.Windows.Forms.ProgressBar
        Me.ProgLabel = New System.Windows.Forms.Label
        Me.ErrMsgList = New System.Windows.Forms.ListBox
        Me.Panel3.SuspendLayout()
        Me.ErrMsgPanel.SuspendLayout()
        Me.ProgPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmd_cancel
        '
        Me.cmd_cancel.Location = New System.Drawing.Point(368, 8)
        Me.cmd_cancel.Name = "cmd_cancel"
        Me.cmd_cancel.Size = New System.Drawing.Size(64, 24)
        Me.cmd_cancel.TabIndex = 5
        Me.cmd_cancel.Text = "&Cancel"
        '
        'Panel3
        '
        Me.Panel3.Controls.AddRange(New System.Windows.Forms.Control() {Me.ErrMsgPanel, Me.ProgPanel, Me.cmd_cancel, Me.ProgLabel})
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(442, 294)
        Me.Panel3.TabIndex = 7
        '
        'ErrMsgPanel
        '
        Me.ErrMsgPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.ErrMsgList, Me.Label1})
        Me.ErrMsgPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ErrMsgPanel.Location = New System.Drawing.Point(0, 96)
        Me.ErrMsgPanel.Name = "ErrMsgPanel"
        Me.ErrMsgPanel.Size = New System.Drawing.Size(442, 198)
        Me.ErrMsgPanel.TabIndex = 8
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(442, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "There were errors"
        '
        'ProgPanel
        '
        Me.ProgPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.lbl_eta, Me.ProgBar})
        Me.ProgPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ProgPanel.Location = New System.Drawing.Point(0, 64)
        Me.ProgPanel.Name = "ProgPanel"
        Me.ProgPanel.Size = New System.Drawing.Size(442, 32)
        Me.ProgPanel.TabIndex = 7
        '
        'lbl_eta
        '
        Me.lbl_eta.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbl_eta.Location = New System.Drawing.Point(0, 16)
        Me.lbl_eta.Name = "lbl_eta"
        Me.lbl_eta.Size = New System.Drawing.Size(442, 16)
        Me.lbl_eta.TabIndex = 5
        Me.lbl_eta.Text = "lbl_eta"
        '
        'ProgBar
        '
        Me.ProgBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.ProgBar.Name = "ProgBar"
        Me.ProgBar.Size = New System.Drawing.Size(442, 16)
        Me.ProgBar.TabIndex = 1
        '
        'ProgLabel
        '
        Me.ProgLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ProgLabel.Name = "ProgLabel"
        Me.ProgLabel.Size = New System.Drawing.Size(442, 64)
        Me.ProgLabel.TabIndex = 2
        Me.ProgLabel.Text = "Label1"
        '
        'ErrMsgList
        '
        Me.ErrMsgList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ErrMsgList.HorizontalScrollbar = True
        Me.ErrMsgList.Location = New System.Drawing.Point(0, 24)
        Me.ErrMsgList.Name = "ErrMsgList"
        Me.ErrMsgList.Size = New System.Drawing.Size(442, 173)
        Me.ErrMsgList.TabIndex = 1
        '
        'Progress
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(442, 294)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel3})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Progress"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Progress"
        Me.TopMost = True
        Me.Panel3.ResumeLayout(False)
        Me.ErrMsgPanel.ResumeLayout(False)
        Me.ProgPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
