Partial Class gsxconfig
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tab_general = New System.Windows.Forms.TabPage
        Me.label_lineOut = New System.Windows.Forms.Label
        Me.Label36 = New System.Windows.Forms.Label
        Me.ctl_lineOut = New System.Windows.Forms.TrackBar
        Me.ctl_startup_mode = New System.Windows.Forms.ComboBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.ctl_timezone = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.ctl_metric = New System.Windows.Forms.ComboBox
        Me.lbl_pulses_per_mile = New System.Windows.Forms.Label
        Me.ctl_pulses_per_mile = New System.Windows.Forms.TextBox
        Me.lbl_busid = New System.Windows.Forms.Label
        Me.ctl_busid = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.ctl_backlight = New System.Windows.Forms.ComboBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.ctl_video_out = New System.Windows.Forms.ComboBox
        Me.tab_record = New System.Windows.Forms.TabPage
        Me.label_lineIn = New System.Windows.Forms.Label
        Me.Label30 = New System.Windows.Forms.Label
        Me.ctl_lineIn = New System.Windows.Forms.TrackBar
        Me.Label21 = New System.Windows.Forms.Label
        Me.ctl_record_max_size = New System.Windows.Forms.ComboBox
        Me.ctl_fullstop = New System.Windows.Forms.CheckBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.ctl_audio = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.ctl_camera_dwell = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.ctl_shutdown_delay = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.ctl_startup_delay = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ctl_camera_max = New System.Windows.Forms.ComboBox
        Me.tab_timers = New System.Windows.Forms.TabPage
        Me.Label28 = New System.Windows.Forms.Label
        Me.ctl_alarm_delay = New System.Windows.Forms.ComboBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.ctl_alarm_duration = New System.Windows.Forms.ComboBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.ctl_alarm_notify = New System.Windows.Forms.ComboBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.ctl_countdown_time = New System.Windows.Forms.ComboBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.ctl_countdown_trigger = New System.Windows.Forms.ComboBox
        Me.tab_sensors = New System.Windows.Forms.TabPage
        Me.lbl_sensor_camera = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.ctl_sensor_camera_proto = New System.Windows.Forms.ComboBox
        Me.ctl_sensor_name_proto = New System.Windows.Forms.TextBox
        Me.ctl_sensor_idx_proto = New System.Windows.Forms.Label
        Me.tab_video = New System.Windows.Forms.TabPage
        Me.label_brightness = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.ctl_resolution = New System.Windows.Forms.ComboBox
        Me.ctl_camera_gray = New System.Windows.Forms.RadioButton
        Me.ctl_camera_gray_color = New System.Windows.Forms.RadioButton
        Me.Label19 = New System.Windows.Forms.Label
        Me.ctl_record_fps = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ctl_record_quality = New System.Windows.Forms.ComboBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.ctl_subtitle_position = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.ctl_subtitle_type = New System.Windows.Forms.ComboBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.ctl_tv_norm = New System.Windows.Forms.ComboBox
        Me.label_contrast = New System.Windows.Forms.Label
        Me.label_hue = New System.Windows.Forms.Label
        Me.label_saturation = New System.Windows.Forms.Label
        Me.ctl_saturation = New System.Windows.Forms.TrackBar
        Me.ctl_contrast = New System.Windows.Forms.TrackBar
        Me.ctl_hue = New System.Windows.Forms.TrackBar
        Me.ctl_brightness = New System.Windows.Forms.TrackBar
        Me.tab_battery = New System.Windows.Forms.TabPage
        Me.group_external = New System.Windows.Forms.GroupBox
        Me.Label35 = New System.Windows.Forms.Label
        Me.ctl_extVmax = New System.Windows.Forms.TrackBar
        Me.label_extVmax = New System.Windows.Forms.Label
        Me.Label33 = New System.Windows.Forms.Label
        Me.label_extVmin = New System.Windows.Forms.Label
        Me.ctl_extVmin = New System.Windows.Forms.TrackBar
        Me.group_internal = New System.Windows.Forms.GroupBox
        Me.Label31 = New System.Windows.Forms.Label
        Me.ctl_intVmax = New System.Windows.Forms.TrackBar
        Me.label_intVmax = New System.Windows.Forms.Label
        Me.Label29 = New System.Windows.Forms.Label
        Me.label_intVmin = New System.Windows.Forms.Label
        Me.ctl_intVmin = New System.Windows.Forms.TrackBar
        Me.tab_motion = New System.Windows.Forms.TabPage
        Me.MotionGrid1 = New zalratix.MotionGrid
        Me.lbl_record_motion_delay = New System.Windows.Forms.Label
        Me.ctl_record_motion_delay = New System.Windows.Forms.ComboBox
        Me.tab_network = New System.Windows.Forms.TabPage
        Me.Label37 = New System.Windows.Forms.Label
        Me.ctl_dhcp_refresh = New System.Windows.Forms.ComboBox
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnu_file = New System.Windows.Forms.MenuItem
        Me.mnu_save = New System.Windows.Forms.MenuItem
        Me.mnu_save_as = New System.Windows.Forms.MenuItem
        Me.mnu_close = New System.Windows.Forms.MenuItem
        Me.cmd_save = New System.Windows.Forms.Button
        Me.cmd_apply = New System.Windows.Forms.Button
        Me.cmd_cancel = New System.Windows.Forms.Button
        Me.dlg_open = New System.Windows.Forms.OpenFileDialog
        Me.TabControl1.SuspendLayout()
        Me.tab_general.SuspendLayout()
        CType(Me.ctl_lineOut, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tab_record.SuspendLayout()
        CType(Me.ctl_lineIn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tab_timers.SuspendLayout()
        Me.tab_sensors.SuspendLayout()
        Me.tab_video.SuspendLayout()
        CType(Me.ctl_saturation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ctl_contrast, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ctl_hue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ctl_brightness, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tab_battery.SuspendLayout()
        Me.group_external.SuspendLayout()
        CType(Me.ctl_extVmax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ctl_extVmin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_internal.SuspendLayout()
        CType(Me.ctl_intVmax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ctl_intVmin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tab_motion.SuspendLayout()
        Me.tab_network.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tab_general)
        Me.TabControl1.Controls.Add(Me.tab_record)
        Me.TabControl1.Controls.Add(Me.tab_timers)
        Me.TabControl1.Controls.Add(Me.tab_sensors)
        Me.TabControl1.Controls.Add(Me.tab_video)
        Me.TabControl1.Controls.Add(Me.tab_battery)
        Me.TabControl1.Controls.Add(Me.tab_motion)
        Me.TabControl1.Controls.Add(Me.tab_network)
        Me.TabControl1.Location = New System.Drawing.Point(8, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(288, 336)
        Me.TabControl1.TabIndex = 0
        Me.TabControl1.Tag = "!product-viperfish"
        '
        'tab_general
        '
        Me.tab_general.Controls.Add(Me.label_lineOut)
        Me.tab_general.Controls.Add(Me.Label36)
        Me.tab_general.Controls.Add(Me.ctl_lineOut)
        Me.tab_general.Controls.Add(Me.ctl_startup_mode)
        Me.tab_general.Controls.Add(Me.Label15)
        Me.tab_general.Controls.Add(Me.Label9)
        Me.tab_general.Controls.Add(Me.ctl_timezone)
        Me.tab_general.Controls.Add(Me.Label3)
        Me.tab_general.Controls.Add(Me.ctl_metric)
        Me.tab_general.Controls.Add(Me.lbl_pulses_per_mile)
        Me.tab_general.Controls.Add(Me.ctl_pulses_per_mile)
        Me.tab_general.Controls.Add(Me.lbl_busid)
        Me.tab_general.Controls.Add(Me.ctl_busid)
        Me.tab_general.Controls.Add(Me.Label22)
        Me.tab_general.Controls.Add(Me.ctl_backlight)
        Me.tab_general.Controls.Add(Me.Label23)
        Me.tab_general.Controls.Add(Me.ctl_video_out)
        Me.tab_general.Location = New System.Drawing.Point(4, 22)
        Me.tab_general.Name = "tab_general"
        Me.tab_general.Size = New System.Drawing.Size(280, 310)
        Me.tab_general.TabIndex = 0
        Me.tab_general.Text = "General"
        '
        'label_lineOut
        '
        Me.label_lineOut.Location = New System.Drawing.Point(244, 192)
        Me.label_lineOut.Name = "label_lineOut"
        Me.label_lineOut.Size = New System.Drawing.Size(24, 16)
        Me.label_lineOut.TabIndex = 32
        Me.label_lineOut.Tag = ""
        Me.label_lineOut.Text = "0"
        Me.label_lineOut.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label36
        '
        Me.Label36.Location = New System.Drawing.Point(12, 192)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(88, 16)
        Me.Label36.TabIndex = 31
        Me.Label36.Tag = ""
        Me.Label36.Text = "Volume Out"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_lineOut
        '
        Me.ctl_lineOut.Location = New System.Drawing.Point(108, 184)
        Me.ctl_lineOut.Maximum = 255
        Me.ctl_lineOut.Name = "ctl_lineOut"
        Me.ctl_lineOut.Size = New System.Drawing.Size(128, 42)
        Me.ctl_lineOut.TabIndex = 30
        Me.ctl_lineOut.Tag = ""
        Me.ctl_lineOut.TickFrequency = 16
        '
        'ctl_startup_mode
        '
        Me.ctl_startup_mode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_startup_mode.Location = New System.Drawing.Point(104, 56)
        Me.ctl_startup_mode.Name = "ctl_startup_mode"
        Me.ctl_startup_mode.Size = New System.Drawing.Size(136, 21)
        Me.ctl_startup_mode.TabIndex = 12
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(24, 56)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(72, 16)
        Me.Label15.TabIndex = 11
        Me.Label15.Text = "Startup Mode"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(24, 88)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(72, 16)
        Me.Label9.TabIndex = 9
        Me.Label9.Text = "Time Zone"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_timezone
        '
        Me.ctl_timezone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_timezone.Location = New System.Drawing.Point(104, 88)
        Me.ctl_timezone.Name = "ctl_timezone"
        Me.ctl_timezone.Size = New System.Drawing.Size(136, 21)
        Me.ctl_timezone.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 120)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 24)
        Me.Label3.TabIndex = 7
        Me.Label3.Tag = "sensor-bus,product-viperfish,!product-viperfish_deep"
        Me.Label3.Text = "Units"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_metric
        '
        Me.ctl_metric.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_metric.Location = New System.Drawing.Point(104, 120)
        Me.ctl_metric.Name = "ctl_metric"
        Me.ctl_metric.Size = New System.Drawing.Size(136, 21)
        Me.ctl_metric.TabIndex = 6
        Me.ctl_metric.Tag = "sensor-bus,product-viperfish,!product-viperfish_deep"
        '
        'lbl_pulses_per_mile
        '
        Me.lbl_pulses_per_mile.Location = New System.Drawing.Point(8, 152)
        Me.lbl_pulses_per_mile.Name = "lbl_pulses_per_mile"
        Me.lbl_pulses_per_mile.Size = New System.Drawing.Size(88, 16)
        Me.lbl_pulses_per_mile.TabIndex = 5
        Me.lbl_pulses_per_mile.Tag = "sensor-bus,!product-viperfish"
        Me.lbl_pulses_per_mile.Text = "Pulses Per Unit"
        Me.lbl_pulses_per_mile.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_pulses_per_mile
        '
        Me.ctl_pulses_per_mile.Location = New System.Drawing.Point(104, 152)
        Me.ctl_pulses_per_mile.Name = "ctl_pulses_per_mile"
        Me.ctl_pulses_per_mile.Size = New System.Drawing.Size(136, 20)
        Me.ctl_pulses_per_mile.TabIndex = 4
        Me.ctl_pulses_per_mile.Tag = "sensor-bus,!product-viperfish"
        Me.ctl_pulses_per_mile.Text = "ctl_pulses_per_mile"
        '
        'lbl_busid
        '
        Me.lbl_busid.Location = New System.Drawing.Point(24, 24)
        Me.lbl_busid.Name = "lbl_busid"
        Me.lbl_busid.Size = New System.Drawing.Size(72, 16)
        Me.lbl_busid.TabIndex = 2
        Me.lbl_busid.Text = "ID"
        Me.lbl_busid.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_busid
        '
        Me.ctl_busid.Location = New System.Drawing.Point(104, 24)
        Me.ctl_busid.Name = "ctl_busid"
        Me.ctl_busid.Size = New System.Drawing.Size(136, 20)
        Me.ctl_busid.TabIndex = 0
        Me.ctl_busid.Text = "ctl_busid"
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(24, 232)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(72, 16)
        Me.Label22.TabIndex = 11
        Me.Label22.Tag = "product-viperfish,!product-viperfish_deep"
        Me.Label22.Text = "Backlight"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_backlight
        '
        Me.ctl_backlight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_backlight.Location = New System.Drawing.Point(104, 232)
        Me.ctl_backlight.Name = "ctl_backlight"
        Me.ctl_backlight.Size = New System.Drawing.Size(136, 21)
        Me.ctl_backlight.TabIndex = 12
        Me.ctl_backlight.Tag = "product-viperfish,!product-viperfish_deep"
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(24, 264)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(72, 16)
        Me.Label23.TabIndex = 11
        Me.Label23.Tag = "product-viperfish,!product-viperfish_deep"
        Me.Label23.Text = "Video Output"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_video_out
        '
        Me.ctl_video_out.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_video_out.Location = New System.Drawing.Point(104, 264)
        Me.ctl_video_out.Name = "ctl_video_out"
        Me.ctl_video_out.Size = New System.Drawing.Size(136, 21)
        Me.ctl_video_out.TabIndex = 12
        Me.ctl_video_out.Tag = "product-viperfish,!product-viperfish_deep"
        '
        'tab_record
        '
        Me.tab_record.Controls.Add(Me.label_lineIn)
        Me.tab_record.Controls.Add(Me.Label30)
        Me.tab_record.Controls.Add(Me.ctl_lineIn)
        Me.tab_record.Controls.Add(Me.Label21)
        Me.tab_record.Controls.Add(Me.ctl_record_max_size)
        Me.tab_record.Controls.Add(Me.ctl_fullstop)
        Me.tab_record.Controls.Add(Me.Label20)
        Me.tab_record.Controls.Add(Me.ctl_audio)
        Me.tab_record.Controls.Add(Me.Label6)
        Me.tab_record.Controls.Add(Me.ctl_camera_dwell)
        Me.tab_record.Controls.Add(Me.Label5)
        Me.tab_record.Controls.Add(Me.ctl_shutdown_delay)
        Me.tab_record.Controls.Add(Me.Label4)
        Me.tab_record.Controls.Add(Me.ctl_startup_delay)
        Me.tab_record.Controls.Add(Me.Label1)
        Me.tab_record.Controls.Add(Me.ctl_camera_max)
        Me.tab_record.Location = New System.Drawing.Point(4, 22)
        Me.tab_record.Name = "tab_record"
        Me.tab_record.Size = New System.Drawing.Size(280, 310)
        Me.tab_record.TabIndex = 1
        Me.tab_record.Text = "Recording"
        '
        'label_lineIn
        '
        Me.label_lineIn.Location = New System.Drawing.Point(248, 64)
        Me.label_lineIn.Name = "label_lineIn"
        Me.label_lineIn.Size = New System.Drawing.Size(24, 16)
        Me.label_lineIn.TabIndex = 29
        Me.label_lineIn.Tag = "!video-hikvision"
        Me.label_lineIn.Text = "0"
        Me.label_lineIn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(16, 64)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(88, 16)
        Me.Label30.TabIndex = 19
        Me.Label30.Tag = "!video-hikvision"
        Me.Label30.Text = "Volume In"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_lineIn
        '
        Me.ctl_lineIn.Location = New System.Drawing.Point(112, 56)
        Me.ctl_lineIn.Maximum = 255
        Me.ctl_lineIn.Name = "ctl_lineIn"
        Me.ctl_lineIn.Size = New System.Drawing.Size(128, 42)
        Me.ctl_lineIn.TabIndex = 18
        Me.ctl_lineIn.Tag = "!video-hikvision"
        Me.ctl_lineIn.TickFrequency = 16
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(8, 248)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(96, 24)
        Me.Label21.TabIndex = 17
        Me.Label21.Tag = "product-viperfish"
        Me.Label21.Text = "Max Record Size"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_record_max_size
        '
        Me.ctl_record_max_size.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_record_max_size.Location = New System.Drawing.Point(112, 248)
        Me.ctl_record_max_size.Name = "ctl_record_max_size"
        Me.ctl_record_max_size.Size = New System.Drawing.Size(128, 21)
        Me.ctl_record_max_size.TabIndex = 16
        Me.ctl_record_max_size.Tag = "product-viperfish"
        '
        'ctl_fullstop
        '
        Me.ctl_fullstop.Location = New System.Drawing.Point(72, 280)
        Me.ctl_fullstop.Name = "ctl_fullstop"
        Me.ctl_fullstop.Size = New System.Drawing.Size(168, 16)
        Me.ctl_fullstop.TabIndex = 15
        Me.ctl_fullstop.Tag = "product-vf"
        Me.ctl_fullstop.Text = "Overwrite Protect"
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(8, 24)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(96, 24)
        Me.Label20.TabIndex = 14
        Me.Label20.Tag = ""
        Me.Label20.Text = "Audio"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_audio
        '
        Me.ctl_audio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_audio.Location = New System.Drawing.Point(112, 24)
        Me.ctl_audio.Name = "ctl_audio"
        Me.ctl_audio.Size = New System.Drawing.Size(128, 21)
        Me.ctl_audio.TabIndex = 13
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(24, 208)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(80, 24)
        Me.Label6.TabIndex = 12
        Me.Label6.Tag = "video-hauppauge"
        Me.Label6.Text = "Dwell Time"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_camera_dwell
        '
        Me.ctl_camera_dwell.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_camera_dwell.Location = New System.Drawing.Point(112, 208)
        Me.ctl_camera_dwell.Name = "ctl_camera_dwell"
        Me.ctl_camera_dwell.Size = New System.Drawing.Size(128, 21)
        Me.ctl_camera_dwell.TabIndex = 11
        Me.ctl_camera_dwell.Tag = "video-hauppauge"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(24, 168)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 24)
        Me.Label5.TabIndex = 10
        Me.Label5.Tag = "sensor-bus,product-viper"
        Me.Label5.Text = "Record Extend"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_shutdown_delay
        '
        Me.ctl_shutdown_delay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_shutdown_delay.Location = New System.Drawing.Point(112, 168)
        Me.ctl_shutdown_delay.Name = "ctl_shutdown_delay"
        Me.ctl_shutdown_delay.Size = New System.Drawing.Size(128, 21)
        Me.ctl_shutdown_delay.TabIndex = 9
        Me.ctl_shutdown_delay.Tag = "sensor-bus,product-viper"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(24, 144)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 24)
        Me.Label4.TabIndex = 8
        Me.Label4.Tag = "sensor-bus,product-viper"
        Me.Label4.Text = "Record Delay"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_startup_delay
        '
        Me.ctl_startup_delay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_startup_delay.Location = New System.Drawing.Point(112, 144)
        Me.ctl_startup_delay.Name = "ctl_startup_delay"
        Me.ctl_startup_delay.Size = New System.Drawing.Size(128, 21)
        Me.ctl_startup_delay.TabIndex = 7
        Me.ctl_startup_delay.Tag = "sensor-bus,product-viper"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(24, 104)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 24)
        Me.Label1.TabIndex = 2
        Me.Label1.Tag = ""
        Me.Label1.Text = "Max Cameras"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_camera_max
        '
        Me.ctl_camera_max.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_camera_max.Location = New System.Drawing.Point(112, 104)
        Me.ctl_camera_max.Name = "ctl_camera_max"
        Me.ctl_camera_max.Size = New System.Drawing.Size(128, 21)
        Me.ctl_camera_max.TabIndex = 0
        Me.ctl_camera_max.Tag = ""
        '
        'tab_timers
        '
        Me.tab_timers.Controls.Add(Me.Label28)
        Me.tab_timers.Controls.Add(Me.ctl_alarm_delay)
        Me.tab_timers.Controls.Add(Me.Label26)
        Me.tab_timers.Controls.Add(Me.ctl_alarm_duration)
        Me.tab_timers.Controls.Add(Me.Label27)
        Me.tab_timers.Controls.Add(Me.ctl_alarm_notify)
        Me.tab_timers.Controls.Add(Me.Label24)
        Me.tab_timers.Controls.Add(Me.ctl_countdown_time)
        Me.tab_timers.Controls.Add(Me.Label25)
        Me.tab_timers.Controls.Add(Me.ctl_countdown_trigger)
        Me.tab_timers.Location = New System.Drawing.Point(4, 22)
        Me.tab_timers.Name = "tab_timers"
        Me.tab_timers.Size = New System.Drawing.Size(280, 310)
        Me.tab_timers.TabIndex = 4
        Me.tab_timers.Tag = "product-viperfish_deep"
        Me.tab_timers.Text = "Timers"
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(16, 136)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(96, 24)
        Me.Label28.TabIndex = 20
        Me.Label28.Tag = ""
        Me.Label28.Text = "Alarm Delay"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_alarm_delay
        '
        Me.ctl_alarm_delay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_alarm_delay.Location = New System.Drawing.Point(120, 136)
        Me.ctl_alarm_delay.Name = "ctl_alarm_delay"
        Me.ctl_alarm_delay.Size = New System.Drawing.Size(128, 21)
        Me.ctl_alarm_delay.TabIndex = 19
        Me.ctl_alarm_delay.Tag = ""
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(16, 112)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(96, 24)
        Me.Label26.TabIndex = 18
        Me.Label26.Tag = ""
        Me.Label26.Text = "Alarm Duration"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_alarm_duration
        '
        Me.ctl_alarm_duration.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_alarm_duration.Location = New System.Drawing.Point(120, 112)
        Me.ctl_alarm_duration.Name = "ctl_alarm_duration"
        Me.ctl_alarm_duration.Size = New System.Drawing.Size(128, 21)
        Me.ctl_alarm_duration.TabIndex = 17
        Me.ctl_alarm_duration.Tag = ""
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(8, 88)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(104, 24)
        Me.Label27.TabIndex = 16
        Me.Label27.Tag = ""
        Me.Label27.Text = "Alarm Event"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_alarm_notify
        '
        Me.ctl_alarm_notify.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_alarm_notify.Location = New System.Drawing.Point(120, 88)
        Me.ctl_alarm_notify.Name = "ctl_alarm_notify"
        Me.ctl_alarm_notify.Size = New System.Drawing.Size(128, 21)
        Me.ctl_alarm_notify.TabIndex = 15
        Me.ctl_alarm_notify.Tag = ""
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(16, 48)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(96, 24)
        Me.Label24.TabIndex = 14
        Me.Label24.Tag = ""
        Me.Label24.Text = "Startup Delay"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_countdown_time
        '
        Me.ctl_countdown_time.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_countdown_time.Location = New System.Drawing.Point(120, 48)
        Me.ctl_countdown_time.Name = "ctl_countdown_time"
        Me.ctl_countdown_time.Size = New System.Drawing.Size(128, 21)
        Me.ctl_countdown_time.TabIndex = 13
        Me.ctl_countdown_time.Tag = ""
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(8, 24)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(104, 24)
        Me.Label25.TabIndex = 12
        Me.Label25.Tag = ""
        Me.Label25.Text = "Startup Trigger"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_countdown_trigger
        '
        Me.ctl_countdown_trigger.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_countdown_trigger.Location = New System.Drawing.Point(120, 24)
        Me.ctl_countdown_trigger.Name = "ctl_countdown_trigger"
        Me.ctl_countdown_trigger.Size = New System.Drawing.Size(128, 21)
        Me.ctl_countdown_trigger.TabIndex = 11
        Me.ctl_countdown_trigger.Tag = ""
        '
        'tab_sensors
        '
        Me.tab_sensors.Controls.Add(Me.lbl_sensor_camera)
        Me.tab_sensors.Controls.Add(Me.Label17)
        Me.tab_sensors.Controls.Add(Me.Label16)
        Me.tab_sensors.Controls.Add(Me.ctl_sensor_camera_proto)
        Me.tab_sensors.Controls.Add(Me.ctl_sensor_name_proto)
        Me.tab_sensors.Controls.Add(Me.ctl_sensor_idx_proto)
        Me.tab_sensors.Location = New System.Drawing.Point(4, 22)
        Me.tab_sensors.Name = "tab_sensors"
        Me.tab_sensors.Size = New System.Drawing.Size(280, 310)
        Me.tab_sensors.TabIndex = 2
        Me.tab_sensors.Tag = ""
        Me.tab_sensors.Text = "Sensors"
        '
        'lbl_sensor_camera
        '
        Me.lbl_sensor_camera.Location = New System.Drawing.Point(168, 16)
        Me.lbl_sensor_camera.Name = "lbl_sensor_camera"
        Me.lbl_sensor_camera.Size = New System.Drawing.Size(56, 16)
        Me.lbl_sensor_camera.TabIndex = 8
        Me.lbl_sensor_camera.Text = "Camera"
        Me.lbl_sensor_camera.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(72, 16)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(56, 16)
        Me.Label17.TabIndex = 7
        Me.Label17.Text = "Label"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(0, 16)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(56, 16)
        Me.Label16.TabIndex = 6
        Me.Label16.Text = "Sensor"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'ctl_sensor_camera_proto
        '
        Me.ctl_sensor_camera_proto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_sensor_camera_proto.Location = New System.Drawing.Point(160, 40)
        Me.ctl_sensor_camera_proto.Name = "ctl_sensor_camera_proto"
        Me.ctl_sensor_camera_proto.Size = New System.Drawing.Size(80, 21)
        Me.ctl_sensor_camera_proto.TabIndex = 5
        Me.ctl_sensor_camera_proto.Visible = False
        '
        'ctl_sensor_name_proto
        '
        Me.ctl_sensor_name_proto.Location = New System.Drawing.Point(64, 40)
        Me.ctl_sensor_name_proto.Name = "ctl_sensor_name_proto"
        Me.ctl_sensor_name_proto.Size = New System.Drawing.Size(80, 20)
        Me.ctl_sensor_name_proto.TabIndex = 4
        Me.ctl_sensor_name_proto.Text = "ctl_sensor_name"
        Me.ctl_sensor_name_proto.Visible = False
        '
        'ctl_sensor_idx_proto
        '
        Me.ctl_sensor_idx_proto.Location = New System.Drawing.Point(16, 40)
        Me.ctl_sensor_idx_proto.Name = "ctl_sensor_idx_proto"
        Me.ctl_sensor_idx_proto.Size = New System.Drawing.Size(40, 16)
        Me.ctl_sensor_idx_proto.TabIndex = 3
        Me.ctl_sensor_idx_proto.Text = "ctl_sensor_idx"
        Me.ctl_sensor_idx_proto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ctl_sensor_idx_proto.Visible = False
        '
        'tab_video
        '
        Me.tab_video.Controls.Add(Me.label_brightness)
        Me.tab_video.Controls.Add(Me.Label18)
        Me.tab_video.Controls.Add(Me.ctl_resolution)
        Me.tab_video.Controls.Add(Me.ctl_camera_gray)
        Me.tab_video.Controls.Add(Me.ctl_camera_gray_color)
        Me.tab_video.Controls.Add(Me.Label19)
        Me.tab_video.Controls.Add(Me.ctl_record_fps)
        Me.tab_video.Controls.Add(Me.Label2)
        Me.tab_video.Controls.Add(Me.ctl_record_quality)
        Me.tab_video.Controls.Add(Me.Label14)
        Me.tab_video.Controls.Add(Me.Label13)
        Me.tab_video.Controls.Add(Me.Label12)
        Me.tab_video.Controls.Add(Me.Label11)
        Me.tab_video.Controls.Add(Me.Label10)
        Me.tab_video.Controls.Add(Me.ctl_subtitle_position)
        Me.tab_video.Controls.Add(Me.Label8)
        Me.tab_video.Controls.Add(Me.ctl_subtitle_type)
        Me.tab_video.Controls.Add(Me.Label7)
        Me.tab_video.Controls.Add(Me.ctl_tv_norm)
        Me.tab_video.Controls.Add(Me.label_contrast)
        Me.tab_video.Controls.Add(Me.label_hue)
        Me.tab_video.Controls.Add(Me.label_saturation)
        Me.tab_video.Controls.Add(Me.ctl_saturation)
        Me.tab_video.Controls.Add(Me.ctl_contrast)
        Me.tab_video.Controls.Add(Me.ctl_hue)
        Me.tab_video.Controls.Add(Me.ctl_brightness)
        Me.tab_video.Location = New System.Drawing.Point(4, 22)
        Me.tab_video.Name = "tab_video"
        Me.tab_video.Size = New System.Drawing.Size(280, 310)
        Me.tab_video.TabIndex = 3
        Me.tab_video.Text = "Video"
        '
        'label_brightness
        '
        Me.label_brightness.Location = New System.Drawing.Point(224, 72)
        Me.label_brightness.Name = "label_brightness"
        Me.label_brightness.Size = New System.Drawing.Size(24, 16)
        Me.label_brightness.TabIndex = 28
        Me.label_brightness.Tag = "!product-gsx"
        Me.label_brightness.Text = "0"
        Me.label_brightness.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(16, 160)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(104, 24)
        Me.Label18.TabIndex = 26
        Me.Label18.Tag = "!video-hauppauge"
        Me.Label18.Text = "Video Resolution"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ctl_resolution
        '
        Me.ctl_resolution.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_resolution.Location = New System.Drawing.Point(16, 184)
        Me.ctl_resolution.Name = "ctl_resolution"
        Me.ctl_resolution.Size = New System.Drawing.Size(112, 21)
        Me.ctl_resolution.TabIndex = 25
        Me.ctl_resolution.Tag = "!video-hauppauge"
        '
        'ctl_camera_gray
        '
        Me.ctl_camera_gray.Location = New System.Drawing.Point(152, 48)
        Me.ctl_camera_gray.Name = "ctl_camera_gray"
        Me.ctl_camera_gray.Size = New System.Drawing.Size(104, 16)
        Me.ctl_camera_gray.TabIndex = 24
        Me.ctl_camera_gray.Tag = "codec-divx"
        Me.ctl_camera_gray.Text = "Black and White"
        '
        'ctl_camera_gray_color
        '
        Me.ctl_camera_gray_color.Checked = True
        Me.ctl_camera_gray_color.Location = New System.Drawing.Point(152, 32)
        Me.ctl_camera_gray_color.Name = "ctl_camera_gray_color"
        Me.ctl_camera_gray_color.Size = New System.Drawing.Size(56, 16)
        Me.ctl_camera_gray_color.TabIndex = 23
        Me.ctl_camera_gray_color.TabStop = True
        Me.ctl_camera_gray_color.Tag = "codec-divx"
        Me.ctl_camera_gray_color.Text = "Color"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(16, 72)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(104, 16)
        Me.Label19.TabIndex = 22
        Me.Label19.Tag = ""
        Me.Label19.Text = "Frames per Second"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ctl_record_fps
        '
        Me.ctl_record_fps.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_record_fps.Location = New System.Drawing.Point(16, 88)
        Me.ctl_record_fps.Name = "ctl_record_fps"
        Me.ctl_record_fps.Size = New System.Drawing.Size(112, 21)
        Me.ctl_record_fps.TabIndex = 21
        Me.ctl_record_fps.Tag = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 24)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Record Quality"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_record_quality
        '
        Me.ctl_record_quality.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_record_quality.Location = New System.Drawing.Point(16, 40)
        Me.ctl_record_quality.Name = "ctl_record_quality"
        Me.ctl_record_quality.Size = New System.Drawing.Size(112, 21)
        Me.ctl_record_quality.TabIndex = 19
        '
        'Label14
        '
        Me.Label14.AccessibleDescription = ""
        Me.Label14.Location = New System.Drawing.Point(144, 216)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(64, 16)
        Me.Label14.TabIndex = 18
        Me.Label14.Tag = "!product-gsx"
        Me.Label14.Text = "Saturation"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(144, 72)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(96, 16)
        Me.Label13.TabIndex = 16
        Me.Label13.Tag = "!product-gsx"
        Me.Label13.Text = "Brightness"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(144, 120)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(48, 16)
        Me.Label12.TabIndex = 15
        Me.Label12.Tag = "!product-gsx"
        Me.Label12.Text = "Contrast"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(144, 168)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(40, 16)
        Me.Label11.TabIndex = 14
        Me.Label11.Tag = "!product-gsx"
        Me.Label11.Text = "Hue"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(16, 256)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(88, 16)
        Me.Label10.TabIndex = 10
        Me.Label10.Tag = ""
        Me.Label10.Text = "Subtitle Position"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ctl_subtitle_position
        '
        Me.ctl_subtitle_position.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_subtitle_position.Location = New System.Drawing.Point(16, 272)
        Me.ctl_subtitle_position.Name = "ctl_subtitle_position"
        Me.ctl_subtitle_position.Size = New System.Drawing.Size(112, 21)
        Me.ctl_subtitle_position.TabIndex = 9
        Me.ctl_subtitle_position.Tag = ""
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(16, 216)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(80, 16)
        Me.Label8.TabIndex = 8
        Me.Label8.Tag = "codec-divx, !product-gsx"
        Me.Label8.Text = "Subtitle Type"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ctl_subtitle_type
        '
        Me.ctl_subtitle_type.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_subtitle_type.Location = New System.Drawing.Point(16, 232)
        Me.ctl_subtitle_type.Name = "ctl_subtitle_type"
        Me.ctl_subtitle_type.Size = New System.Drawing.Size(112, 21)
        Me.ctl_subtitle_type.TabIndex = 7
        Me.ctl_subtitle_type.Tag = "codec-divx, !product-gsx"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(16, 120)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(112, 16)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Video Standard"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ctl_tv_norm
        '
        Me.ctl_tv_norm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_tv_norm.Location = New System.Drawing.Point(16, 136)
        Me.ctl_tv_norm.Name = "ctl_tv_norm"
        Me.ctl_tv_norm.Size = New System.Drawing.Size(112, 21)
        Me.ctl_tv_norm.TabIndex = 5
        '
        'label_contrast
        '
        Me.label_contrast.Location = New System.Drawing.Point(224, 120)
        Me.label_contrast.Name = "label_contrast"
        Me.label_contrast.Size = New System.Drawing.Size(24, 16)
        Me.label_contrast.TabIndex = 28
        Me.label_contrast.Tag = "!product-gsx"
        Me.label_contrast.Text = "0"
        Me.label_contrast.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'label_hue
        '
        Me.label_hue.Location = New System.Drawing.Point(224, 168)
        Me.label_hue.Name = "label_hue"
        Me.label_hue.Size = New System.Drawing.Size(24, 16)
        Me.label_hue.TabIndex = 28
        Me.label_hue.Tag = "!product-gsx"
        Me.label_hue.Text = "0"
        Me.label_hue.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'label_saturation
        '
        Me.label_saturation.Location = New System.Drawing.Point(224, 216)
        Me.label_saturation.Name = "label_saturation"
        Me.label_saturation.Size = New System.Drawing.Size(24, 16)
        Me.label_saturation.TabIndex = 28
        Me.label_saturation.Tag = "!product-gsx"
        Me.label_saturation.Text = "0"
        Me.label_saturation.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'ctl_saturation
        '
        Me.ctl_saturation.Location = New System.Drawing.Point(136, 232)
        Me.ctl_saturation.Maximum = 255
        Me.ctl_saturation.Name = "ctl_saturation"
        Me.ctl_saturation.Size = New System.Drawing.Size(120, 42)
        Me.ctl_saturation.TabIndex = 17
        Me.ctl_saturation.Tag = "!product-gsx"
        Me.ctl_saturation.TickFrequency = 16
        '
        'ctl_contrast
        '
        Me.ctl_contrast.Location = New System.Drawing.Point(136, 136)
        Me.ctl_contrast.Maximum = 255
        Me.ctl_contrast.Name = "ctl_contrast"
        Me.ctl_contrast.Size = New System.Drawing.Size(120, 42)
        Me.ctl_contrast.TabIndex = 12
        Me.ctl_contrast.Tag = "!product-gsx"
        Me.ctl_contrast.TickFrequency = 16
        '
        'ctl_hue
        '
        Me.ctl_hue.Location = New System.Drawing.Point(136, 184)
        Me.ctl_hue.Maximum = 255
        Me.ctl_hue.Name = "ctl_hue"
        Me.ctl_hue.Size = New System.Drawing.Size(120, 42)
        Me.ctl_hue.TabIndex = 13
        Me.ctl_hue.Tag = "!product-gsx"
        Me.ctl_hue.TickFrequency = 16
        '
        'ctl_brightness
        '
        Me.ctl_brightness.Location = New System.Drawing.Point(136, 88)
        Me.ctl_brightness.Maximum = 255
        Me.ctl_brightness.Name = "ctl_brightness"
        Me.ctl_brightness.Size = New System.Drawing.Size(120, 42)
        Me.ctl_brightness.TabIndex = 11
        Me.ctl_brightness.Tag = "!product-gsx"
        Me.ctl_brightness.TickFrequency = 16
        '
        'tab_battery
        '
        Me.tab_battery.Controls.Add(Me.group_external)
        Me.tab_battery.Controls.Add(Me.group_internal)
        Me.tab_battery.Location = New System.Drawing.Point(4, 22)
        Me.tab_battery.Name = "tab_battery"
        Me.tab_battery.Size = New System.Drawing.Size(280, 310)
        Me.tab_battery.TabIndex = 5
        Me.tab_battery.Tag = "product-viperfish_deep"
        Me.tab_battery.Text = "Battery"
        '
        'group_external
        '
        Me.group_external.Controls.Add(Me.Label35)
        Me.group_external.Controls.Add(Me.ctl_extVmax)
        Me.group_external.Controls.Add(Me.label_extVmax)
        Me.group_external.Controls.Add(Me.Label33)
        Me.group_external.Controls.Add(Me.label_extVmin)
        Me.group_external.Controls.Add(Me.ctl_extVmin)
        Me.group_external.Location = New System.Drawing.Point(16, 160)
        Me.group_external.Name = "group_external"
        Me.group_external.Size = New System.Drawing.Size(248, 144)
        Me.group_external.TabIndex = 0
        Me.group_external.TabStop = False
        Me.group_external.Tag = "product-viperfish_deep"
        Me.group_external.Text = "External Battery Voltage"
        '
        'Label35
        '
        Me.Label35.AccessibleDescription = ""
        Me.Label35.Location = New System.Drawing.Point(72, 80)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(56, 16)
        Me.Label35.TabIndex = 39
        Me.Label35.Tag = "!product-viperfish"
        Me.Label35.Text = "Maximum"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ctl_extVmax
        '
        Me.ctl_extVmax.Location = New System.Drawing.Point(64, 96)
        Me.ctl_extVmax.Maximum = 255
        Me.ctl_extVmax.Name = "ctl_extVmax"
        Me.ctl_extVmax.Size = New System.Drawing.Size(112, 42)
        Me.ctl_extVmax.TabIndex = 38
        Me.ctl_extVmax.Tag = "!product-viperfish"
        Me.ctl_extVmax.TickFrequency = 10
        '
        'label_extVmax
        '
        Me.label_extVmax.Location = New System.Drawing.Point(136, 80)
        Me.label_extVmax.Name = "label_extVmax"
        Me.label_extVmax.Size = New System.Drawing.Size(48, 16)
        Me.label_extVmax.TabIndex = 40
        Me.label_extVmax.Tag = "!product-viperfish"
        Me.label_extVmax.Text = "Disabled"
        Me.label_extVmax.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label33
        '
        Me.Label33.AccessibleDescription = ""
        Me.Label33.Location = New System.Drawing.Point(72, 24)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(56, 16)
        Me.Label33.TabIndex = 34
        Me.Label33.Tag = "product-viperfish_deep"
        Me.Label33.Text = "Minimum"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label_extVmin
        '
        Me.label_extVmin.Location = New System.Drawing.Point(136, 24)
        Me.label_extVmin.Name = "label_extVmin"
        Me.label_extVmin.Size = New System.Drawing.Size(48, 16)
        Me.label_extVmin.TabIndex = 37
        Me.label_extVmin.Tag = "product-viperfish_deep"
        Me.label_extVmin.Text = "Disabled"
        Me.label_extVmin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ctl_extVmin
        '
        Me.ctl_extVmin.Location = New System.Drawing.Point(64, 40)
        Me.ctl_extVmin.Maximum = 255
        Me.ctl_extVmin.Name = "ctl_extVmin"
        Me.ctl_extVmin.Size = New System.Drawing.Size(112, 42)
        Me.ctl_extVmin.TabIndex = 32
        Me.ctl_extVmin.Tag = "product-viperfish_deep"
        Me.ctl_extVmin.TickFrequency = 4
        '
        'group_internal
        '
        Me.group_internal.Controls.Add(Me.Label31)
        Me.group_internal.Controls.Add(Me.ctl_intVmax)
        Me.group_internal.Controls.Add(Me.label_intVmax)
        Me.group_internal.Controls.Add(Me.Label29)
        Me.group_internal.Controls.Add(Me.label_intVmin)
        Me.group_internal.Controls.Add(Me.ctl_intVmin)
        Me.group_internal.Location = New System.Drawing.Point(16, 8)
        Me.group_internal.Name = "group_internal"
        Me.group_internal.Size = New System.Drawing.Size(248, 144)
        Me.group_internal.TabIndex = 0
        Me.group_internal.TabStop = False
        Me.group_internal.Tag = "product-viperfish_deep"
        Me.group_internal.Text = "Internal Battery Voltage"
        '
        'Label31
        '
        Me.Label31.AccessibleDescription = ""
        Me.Label31.Location = New System.Drawing.Point(72, 80)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(56, 16)
        Me.Label31.TabIndex = 33
        Me.Label31.Tag = "!product-viperfish"
        Me.Label31.Text = "Maximum"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ctl_intVmax
        '
        Me.ctl_intVmax.Location = New System.Drawing.Point(64, 96)
        Me.ctl_intVmax.Maximum = 255
        Me.ctl_intVmax.Name = "ctl_intVmax"
        Me.ctl_intVmax.Size = New System.Drawing.Size(112, 42)
        Me.ctl_intVmax.TabIndex = 32
        Me.ctl_intVmax.Tag = "!product-viperfish"
        Me.ctl_intVmax.TickFrequency = 3
        '
        'label_intVmax
        '
        Me.label_intVmax.Location = New System.Drawing.Point(136, 80)
        Me.label_intVmax.Name = "label_intVmax"
        Me.label_intVmax.Size = New System.Drawing.Size(48, 16)
        Me.label_intVmax.TabIndex = 34
        Me.label_intVmax.Tag = "!product-viperfish"
        Me.label_intVmax.Text = "Disabled"
        Me.label_intVmax.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label29
        '
        Me.Label29.AccessibleDescription = ""
        Me.Label29.Location = New System.Drawing.Point(72, 24)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(56, 16)
        Me.Label29.TabIndex = 30
        Me.Label29.Tag = "product-viperfish_deep"
        Me.Label29.Text = "Minimum"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label_intVmin
        '
        Me.label_intVmin.Location = New System.Drawing.Point(136, 24)
        Me.label_intVmin.Name = "label_intVmin"
        Me.label_intVmin.Size = New System.Drawing.Size(48, 16)
        Me.label_intVmin.TabIndex = 31
        Me.label_intVmin.Tag = "product-viperfish_deep"
        Me.label_intVmin.Text = "Disabled"
        Me.label_intVmin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ctl_intVmin
        '
        Me.ctl_intVmin.Location = New System.Drawing.Point(64, 40)
        Me.ctl_intVmin.Maximum = 255
        Me.ctl_intVmin.Name = "ctl_intVmin"
        Me.ctl_intVmin.Size = New System.Drawing.Size(112, 42)
        Me.ctl_intVmin.TabIndex = 29
        Me.ctl_intVmin.Tag = "product-viperfish_deep"
        '
        'tab_motion
        '
        Me.tab_motion.Controls.Add(Me.MotionGrid1)
        Me.tab_motion.Controls.Add(Me.lbl_record_motion_delay)
        Me.tab_motion.Controls.Add(Me.ctl_record_motion_delay)
        Me.tab_motion.Location = New System.Drawing.Point(4, 22)
        Me.tab_motion.Name = "tab_motion"
        Me.tab_motion.Size = New System.Drawing.Size(280, 310)
        Me.tab_motion.TabIndex = 6
        Me.tab_motion.Tag = "!product-gsx,!product-viperfish"
        Me.tab_motion.Text = "Motion"
        '
        'MotionGrid1
        '
        Me.MotionGrid1.Location = New System.Drawing.Point(40, 48)
        Me.MotionGrid1.Name = "MotionGrid1"
        Me.MotionGrid1.Size = New System.Drawing.Size(200, 150)
        Me.MotionGrid1.TabIndex = 17
        '
        'lbl_record_motion_delay
        '
        Me.lbl_record_motion_delay.Location = New System.Drawing.Point(40, 8)
        Me.lbl_record_motion_delay.Name = "lbl_record_motion_delay"
        Me.lbl_record_motion_delay.Size = New System.Drawing.Size(80, 24)
        Me.lbl_record_motion_delay.TabIndex = 16
        Me.lbl_record_motion_delay.Tag = ""
        Me.lbl_record_motion_delay.Text = "Motion Record"
        Me.lbl_record_motion_delay.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_record_motion_delay
        '
        Me.ctl_record_motion_delay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_record_motion_delay.Location = New System.Drawing.Point(128, 8)
        Me.ctl_record_motion_delay.Name = "ctl_record_motion_delay"
        Me.ctl_record_motion_delay.Size = New System.Drawing.Size(112, 21)
        Me.ctl_record_motion_delay.TabIndex = 15
        Me.ctl_record_motion_delay.Tag = ""
        '
        'tab_network
        '
        Me.tab_network.Controls.Add(Me.Label37)
        Me.tab_network.Controls.Add(Me.ctl_dhcp_refresh)
        Me.tab_network.Location = New System.Drawing.Point(4, 22)
        Me.tab_network.Name = "tab_network"
        Me.tab_network.Size = New System.Drawing.Size(280, 310)
        Me.tab_network.TabIndex = 6
        Me.tab_network.Tag = ""
        Me.tab_network.Text = "Network"
        '
        'Label37
        '
        Me.Label37.Location = New System.Drawing.Point(40, 8)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(80, 24)
        Me.Label37.TabIndex = 16
        Me.Label37.Tag = ""
        Me.Label37.Text = "DHCP Refresh"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctl_dhcp_refresh
        '
        Me.ctl_dhcp_refresh.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctl_dhcp_refresh.Location = New System.Drawing.Point(128, 8)
        Me.ctl_dhcp_refresh.Name = "ctl_dhcp_refresh"
        Me.ctl_dhcp_refresh.Size = New System.Drawing.Size(112, 21)
        Me.ctl_dhcp_refresh.TabIndex = 15
        Me.ctl_dhcp_refresh.Tag = ""
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnu_file})
        '
        'mnu_file
        '
        Me.mnu_file.Index = 0
        Me.mnu_file.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnu_save, Me.mnu_save_as, Me.mnu_close})
        Me.mnu_file.Text = "&Configuration"
        '
        'mnu_save
        '
        Me.mnu_save.Index = 0
        Me.mnu_save.Text = "&Save"
        '
        'mnu_save_as
        '
        Me.mnu_save_as.Index = 1
        Me.mnu_save_as.Text = "Save &As"
        '
        'mnu_close
        '
        Me.mnu_close.Index = 2
        Me.mnu_close.Text = "&Close"
        '
        'cmd_save
        '
        Me.cmd_save.Location = New System.Drawing.Point(16, 352)
        Me.cmd_save.Name = "cmd_save"
        Me.cmd_save.Size = New System.Drawing.Size(80, 24)
        Me.cmd_save.TabIndex = 1
        Me.cmd_save.Text = "&OK"
        '
        'cmd_apply
        '
        Me.cmd_apply.Location = New System.Drawing.Point(104, 352)
        Me.cmd_apply.Name = "cmd_apply"
        Me.cmd_apply.Size = New System.Drawing.Size(80, 24)
        Me.cmd_apply.TabIndex = 2
        Me.cmd_apply.Text = "&Apply"
        '
        'cmd_cancel
        '
        Me.cmd_cancel.Location = New System.Drawing.Point(208, 352)
        Me.cmd_cancel.Name = "cmd_cancel"
        Me.cmd_cancel.Size = New System.Drawing.Size(80, 24)
        Me.cmd_cancel.TabIndex = 3
        Me.cmd_cancel.Text = "&Cancel"
        '
        'gsxconfig
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(304, 381)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmd_cancel)
        Me.Controls.Add(Me.cmd_apply)
        Me.Controls.Add(Me.cmd_save)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Name = "gsxconfig"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "gsxconfig"
        Me.TabControl1.ResumeLayout(False)
        Me.tab_general.ResumeLayout(False)
        Me.tab_general.PerformLayout()
        CType(Me.ctl_lineOut, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tab_record.ResumeLayout(False)
        Me.tab_record.PerformLayout()
        CType(Me.ctl_lineIn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tab_timers.ResumeLayout(False)
        Me.tab_sensors.ResumeLayout(False)
        Me.tab_sensors.PerformLayout()
        Me.tab_video.ResumeLayout(False)
        Me.tab_video.PerformLayout()
        CType(Me.ctl_saturation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ctl_contrast, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ctl_hue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ctl_brightness, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tab_battery.ResumeLayout(False)
        Me.group_external.ResumeLayout(False)
        Me.group_external.PerformLayout()
        CType(Me.ctl_extVmax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ctl_extVmin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_internal.ResumeLayout(False)
        Me.group_internal.PerformLayout()
        CType(Me.ctl_intVmax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ctl_intVmin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tab_motion.ResumeLayout(False)
        Me.tab_network.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
