<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class form_options
#Region "Windows Form Designer generated code "
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tab_options_sensors As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ctl_sensor_check_proto As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmd_cancel As System.Windows.Forms.Button
    Friend WithEvents cmd_apply As System.Windows.Forms.Button
    Friend WithEvents cmd_ok As System.Windows.Forms.Button
    Friend WithEvents ctl_sensor_ignore As System.Windows.Forms.CheckBox
    Friend WithEvents tab_options_video As System.Windows.Forms.TabPage
    Friend WithEvents ctl_modriff_size_proto As System.Windows.Forms.RadioButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tab_options_sensors = New System.Windows.Forms.TabPage
        Me.ctl_sensor_ignore = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ctl_sensor_check_proto = New System.Windows.Forms.CheckBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmd_cancel = New System.Windows.Forms.Button
        Me.cmd_apply = New System.Windows.Forms.Button
        Me.cmd_ok = New System.Windows.Forms.Button
        Me.tab_options_video = New System.Windows.Forms.TabPage
        Me.ctl_modriff_size_proto = New System.Windows.Forms.RadioButton
        Me.TabControl1.SuspendLayout()
        Me.tab_options_sensors.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tab_options_sensors)
        Me.TabControl1.Controls.Add(Me.tab_options_video)
        Me.TabControl1.Location = New System.Drawing.Point(8, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(335, 322)
        Me.TabControl1.TabIndex = 0
        '
        'tab_options_sensors
        '
        Me.tab_options_sensors.Controls.Add(Me.ctl_sensor_ignore)
        Me.tab_options_sensors.Controls.Add(Me.Label2)
        Me.tab_options_sensors.Controls.Add(Me.ctl_sensor_check_proto)
        Me.tab_options_sensors.Location = New System.Drawing.Point(4, 22)
        Me.tab_options_sensors.Name = "tab_options_sensors"
        Me.tab_options_sensors.Size = New System.Drawing.Size(327, 296)
        Me.tab_options_sensors.TabIndex = 1
        Me.tab_options_sensors.Text = "Sensors"
        '
        'ctl_sensor_ignore
        '
        Me.ctl_sensor_ignore.Location = New System.Drawing.Point(16, 8)
        Me.ctl_sensor_ignore.Name = "ctl_sensor_ignore"
        Me.ctl_sensor_ignore.Size = New System.Drawing.Size(248, 24)
        Me.ctl_sensor_ignore.TabIndex = 29
        Me.ctl_sensor_ignore.Text = "Ignore sensors when loading video"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 35)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(325, 40)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Icons for these sensors will be displayed on the video bars below the video displ" & _
            "ay window"
        '
        'ctl_sensor_check_proto
        '
        Me.ctl_sensor_check_proto.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ctl_sensor_check_proto.Location = New System.Drawing.Point(16, 98)
        Me.ctl_sensor_check_proto.Name = "ctl_sensor_check_proto"
        Me.ctl_sensor_check_proto.Size = New System.Drawing.Size(180, 24)
        Me.ctl_sensor_check_proto.TabIndex = 22
        Me.ctl_sensor_check_proto.Text = "ctl_sensor_check_proto"
        '
        'tab_options_video
        '
        Me.tab_options_video.Controls.Add(Me.ctl_modriff_size_proto)
        Me.tab_options_video.Location = New System.Drawing.Point(4, 22)
        Me.tab_options_video.Name = "tab_options_video"
        Me.tab_options_video.Size = New System.Drawing.Size(327, 296)
        Me.tab_options_video.TabIndex = 2
        Me.tab_options_video.Text = "Video"
        '
        'ctl_modriff_size_proto
        '
        Me.ctl_modriff_size_proto.Location = New System.Drawing.Point(16, 16)
        Me.ctl_modriff_size_proto.Name = "ctl_modriff_size_proto"
        Me.ctl_modriff_size_proto.Size = New System.Drawing.Size(180, 24)
        Me.ctl_modriff_size_proto.TabIndex = 0
        Me.ctl_modriff_size_proto.Text = "ctl_modriff_size_proto"
        Me.ctl_modriff_size_proto.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmd_cancel)
        Me.Panel1.Controls.Add(Me.cmd_apply)
        Me.Panel1.Controls.Add(Me.cmd_ok)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 331)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(350, 52)
        Me.Panel1.TabIndex = 7
        '
        'cmd_cancel
        '
        Me.cmd_cancel.Location = New System.Drawing.Point(240, 16)
        Me.cmd_cancel.Name = "cmd_cancel"
        Me.cmd_cancel.Size = New System.Drawing.Size(75, 23)
        Me.cmd_cancel.TabIndex = 9
        Me.cmd_cancel.Text = "&Cancel"
        '
        'cmd_apply
        '
        Me.cmd_apply.Location = New System.Drawing.Point(104, 16)
        Me.cmd_apply.Name = "cmd_apply"
        Me.cmd_apply.Size = New System.Drawing.Size(75, 23)
        Me.cmd_apply.TabIndex = 8
        Me.cmd_apply.Text = "&Apply"
        '
        'cmd_ok
        '
        Me.cmd_ok.Location = New System.Drawing.Point(16, 16)
        Me.cmd_ok.Name = "cmd_ok"
        Me.cmd_ok.Size = New System.Drawing.Size(80, 24)
        Me.cmd_ok.TabIndex = 7
        Me.cmd_ok.Text = "&OK"
        '
        'form_options
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(350, 383)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "form_options"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Viewer Options"
        Me.TabControl1.ResumeLayout(False)
        Me.tab_options_sensors.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
