#Region " Imports "

Imports System
Imports System.Threading
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports AxGLPlayerCtlLib
Imports System.Environment

#End Region

Partial Public Class main_form
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(main_form))
        Me.main_menu = New System.Windows.Forms.MainMenu(Me.components)
        Me.menu_file = New System.Windows.Forms.MenuItem
        Me.menu_file_open = New System.Windows.Forms.MenuItem
        Me.menu_recent = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.menu_file_save = New System.Windows.Forms.MenuItem
        Me.menu_file_save_clip = New System.Windows.Forms.MenuItem
        Me.menu_file_save_still = New System.Windows.Forms.MenuItem
        Me.menu_file_email = New System.Windows.Forms.MenuItem
        Me.menu_file_email_clip = New System.Windows.Forms.MenuItem
        Me.menu_file_email_still = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.menu_update = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.menu_exit = New System.Windows.Forms.MenuItem
        Me.menu_edit = New System.Windows.Forms.MenuItem
        Me.menu_copy = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnu_options = New System.Windows.Forms.MenuItem
        Me.menu_view = New System.Windows.Forms.MenuItem
        Me.menu_view_clip_filter = New System.Windows.Forms.MenuItem
        Me.menu_view_clip_filter_all = New System.Windows.Forms.MenuItem
        Me.menu_view_clip_filter_by_date = New System.Windows.Forms.MenuItem
        Me.menu_view_gps_mapping = New System.Windows.Forms.MenuItem
        Me.menu_view_gps_mapping_show = New System.Windows.Forms.MenuItem
        Me.menu_view_vehicle_locator = New System.Windows.Forms.MenuItem
        Me.menu_view_vehicle_route = New System.Windows.Forms.MenuItem
        Me.menu_view_vehicle_markers = New System.Windows.Forms.MenuItem
        Me.menu_view_di = New System.Windows.Forms.MenuItem
        Me.menu_view_di_off = New System.Windows.Forms.MenuItem
        Me.menu_view_di_forced = New System.Windows.Forms.MenuItem
        Me.menu_view_di_automatic = New System.Windows.Forms.MenuItem
        Me.menu_help = New System.Windows.Forms.MenuItem
        Me.menu_about = New System.Windows.Forms.MenuItem
        Me.mnu_support = New System.Windows.Forms.MenuItem
        Me.mnu_readme = New System.Windows.Forms.MenuItem
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.imgSensor = New System.Windows.Forms.ImageList(Me.components)
        Me.Splitter3 = New System.Windows.Forms.Splitter
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.lstFiles = New System.Windows.Forms.ListView
        Me.menu_edit_popup = New System.Windows.Forms.ContextMenu
        Me.menu_edit_copy_popup = New System.Windows.Forms.MenuItem
        Me.MonthCalendar = New System.Windows.Forms.MonthCalendar
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.lstSensor = New System.Windows.Forms.ListView
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.lstConfig = New System.Windows.Forms.ListView
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.menu_sel = New System.Windows.Forms.ContextMenu
        Me.menu_clip_save = New System.Windows.Forms.MenuItem
        Me.menu_clip_email = New System.Windows.Forms.MenuItem
        Me.menu_still = New System.Windows.Forms.MenuItem
        Me.menu_still_email = New System.Windows.Forms.MenuItem
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.m_player = New AxGLPlayerCtlLib.AxGLPlayerCtl
        Me.graph_panel = New zalratix.ScrollImage
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.m_player, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'main_menu
        '
        Me.main_menu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_file, Me.menu_edit, Me.menu_view, Me.menu_help})
        '
        'menu_file
        '
        Me.menu_file.Index = 0
        Me.menu_file.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_file_open, Me.menu_recent, Me.menu_file_save, Me.menu_file_email, Me.MenuItem1, Me.menu_update, Me.MenuItem3, Me.menu_exit})
        Me.menu_file.Text = "&File"
        '
        'menu_file_open
        '
        Me.menu_file_open.Index = 0
        Me.menu_file_open.Text = "&Open..."
        '
        'menu_recent
        '
        Me.menu_recent.Index = 1
        Me.menu_recent.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem6})
        Me.menu_recent.Text = "Recent Files"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 0
        Me.MenuItem6.Text = "Submenu"
        '
        'menu_file_save
        '
        Me.menu_file_save.Index = 2
        Me.menu_file_save.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_file_save_clip, Me.menu_file_save_still})
        Me.menu_file_save.Text = "Save"
        '
        'menu_file_save_clip
        '
        Me.menu_file_save_clip.Index = 0
        Me.menu_file_save_clip.Text = "Video Clip"
        '
        'menu_file_save_still
        '
        Me.menu_file_save_still.Index = 1
        Me.menu_file_save_still.Text = "Still Image"
        '
        'menu_file_email
        '
        Me.menu_file_email.Index = 3
        Me.menu_file_email.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_file_email_clip, Me.menu_file_email_still})
        Me.menu_file_email.Text = "Send via Email"
        '
        'menu_file_email_clip
        '
        Me.menu_file_email_clip.Index = 0
        Me.menu_file_email_clip.Text = "Video Clip"
        '
        'menu_file_email_still
        '
        Me.menu_file_email_still.Index = 1
        Me.menu_file_email_still.Text = "Still Image"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 4
        Me.MenuItem1.Text = "-"
        '
        'menu_update
        '
        Me.menu_update.Index = 5
        Me.menu_update.Text = "&Check for Updates..."
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 6
        Me.MenuItem3.Text = "-"
        '
        'menu_exit
        '
        Me.menu_exit.Index = 7
        Me.menu_exit.Text = "E&xit"
        '
        'menu_edit
        '
        Me.menu_edit.Index = 1
        Me.menu_edit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_copy, Me.MenuItem2, Me.mnu_options})
        Me.menu_edit.Text = "&Edit"
        '
        'menu_copy
        '
        Me.menu_copy.Enabled = False
        Me.menu_copy.Index = 0
        Me.menu_copy.Text = "&Copy"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "-"
        '
        'mnu_options
        '
        Me.mnu_options.Index = 2
        Me.mnu_options.Text = "&Options"
        '
        'menu_view
        '
        Me.menu_view.Index = 2
        Me.menu_view.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_view_clip_filter, Me.menu_view_gps_mapping, Me.menu_view_di})
        Me.menu_view.Text = "&View"
        '
        'menu_view_clip_filter
        '
        Me.menu_view_clip_filter.Index = 0
        Me.menu_view_clip_filter.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_view_clip_filter_all, Me.menu_view_clip_filter_by_date})
        Me.menu_view_clip_filter.Text = "Clip Filter"
        '
        'menu_view_clip_filter_all
        '
        Me.menu_view_clip_filter_all.Index = 0
        Me.menu_view_clip_filter_all.Text = "All Clips"
        '
        'menu_view_clip_filter_by_date
        '
        Me.menu_view_clip_filter_by_date.Index = 1
        Me.menu_view_clip_filter_by_date.Text = "By Date"
        '
        'menu_view_gps_mapping
        '
        Me.menu_view_gps_mapping.Index = 1
        Me.menu_view_gps_mapping.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_view_gps_mapping_show, Me.menu_view_vehicle_locator, Me.menu_view_vehicle_route})
        Me.menu_view_gps_mapping.Text = "GPS Mapping"
        '
        'menu_view_gps_mapping_show
        '
        Me.menu_view_gps_mapping_show.Index = 0
        Me.menu_view_gps_mapping_show.Text = SHOW_GPS_MAP
        '
        'menu_view_vehicle_locator
        '
        Me.menu_view_vehicle_locator.Index = 1
        Me.menu_view_vehicle_locator.Text = SHOW_VEHICLE_LOCATOR
        '
        'menu_view_vehicle_route
        '
        Me.menu_view_vehicle_route.Index = 2
        Me.menu_view_vehicle_route.Text = SHOW_VEHICLE_ROUTE
        '
        'menu_view_vehicle_markers
        '
        Me.menu_view_vehicle_markers.Index = 3
        Me.menu_view_vehicle_markers.Text = SHOW_VEHICLE_MARKERS
        '
        'menu_view_di
        '
        Me.menu_view_di.Index = 2
        Me.menu_view_di.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_view_di_off, Me.menu_view_di_forced, Me.menu_view_di_automatic})
        Me.menu_view_di.Text = "Deinterlacing"
        '
        'menu_view_di_off
        '
        Me.menu_view_di_off.Checked = True
        Me.menu_view_di_off.Index = 0
        Me.menu_view_di_off.Text = "Off"
        '
        'menu_view_di_forced
        '
        Me.menu_view_di_forced.Index = 1
        Me.menu_view_di_forced.Text = "Forced"
        '
        'menu_view_di_automatic
        '
        Me.menu_view_di_automatic.Index = 2
        Me.menu_view_di_automatic.Text = "Automatic"
        '
        'menu_help
        '
        Me.menu_help.Index = 3
        Me.menu_help.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_about, Me.mnu_support, Me.mnu_readme})
        Me.menu_help.Text = "&Help"
        '
        'menu_about
        '
        Me.menu_about.Index = 0
        Me.menu_about.Text = "&About..."
        '
        'mnu_support
        '
        Me.mnu_support.Index = 1
        Me.mnu_support.Text = "Customer Support..."
        '
        'mnu_readme
        '
        Me.mnu_readme.Index = 2
        Me.mnu_readme.Text = "View README..."
        '
        'Splitter2
        '
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter2.Location = New System.Drawing.Point(196, 399)
        Me.Splitter2.MinExtra = 0
        Me.Splitter2.MinSize = 0
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(596, 4)
        Me.Splitter2.TabIndex = 38
        Me.Splitter2.TabStop = False
        '
        'imgSensor
        '
        Me.imgSensor.ImageStream = CType(resources.GetObject("imgSensor.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgSensor.TransparentColor = System.Drawing.Color.Transparent
        Me.imgSensor.Images.SetKeyName(0, "")
        Me.imgSensor.Images.SetKeyName(1, "")
        Me.imgSensor.Images.SetKeyName(2, "")
        Me.imgSensor.Images.SetKeyName(3, "")
        Me.imgSensor.Images.SetKeyName(4, "")
        Me.imgSensor.Images.SetKeyName(5, "")
        Me.imgSensor.Images.SetKeyName(6, "")
        Me.imgSensor.Images.SetKeyName(7, "")
        Me.imgSensor.Images.SetKeyName(8, "")
        Me.imgSensor.Images.SetKeyName(9, "")
        Me.imgSensor.Images.SetKeyName(10, "")
        Me.imgSensor.Images.SetKeyName(11, "")
        Me.imgSensor.Images.SetKeyName(12, "")
        Me.imgSensor.Images.SetKeyName(13, "")
        Me.imgSensor.Images.SetKeyName(14, "")
        Me.imgSensor.Images.SetKeyName(15, "")
        Me.imgSensor.Images.SetKeyName(16, "")
        Me.imgSensor.Images.SetKeyName(17, "")
        Me.imgSensor.Images.SetKeyName(18, "")
        Me.imgSensor.Images.SetKeyName(19, "")
        Me.imgSensor.Images.SetKeyName(20, "")
        Me.imgSensor.Images.SetKeyName(21, "")
        '
        'Splitter3
        '
        Me.Splitter3.Location = New System.Drawing.Point(192, 0)
        Me.Splitter3.MinExtra = 0
        Me.Splitter3.MinSize = 0
        Me.Splitter3.Name = "Splitter3"
        Me.Splitter3.Size = New System.Drawing.Size(4, 515)
        Me.Splitter3.TabIndex = 36
        Me.Splitter3.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TabControl1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(192, 515)
        Me.Panel1.TabIndex = 35
        '
        'TabControl1
        '
        Me.TabControl1.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(192, 515)
        Me.TabControl1.TabIndex = 53
        Me.TabControl1.Tag = ""
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lstFiles)
        Me.TabPage1.Controls.Add(Me.MonthCalendar)
        Me.TabPage1.Location = New System.Drawing.Point(4, 4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(184, 489)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Video"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'lstFiles
        '
        Me.lstFiles.AllowDrop = True
        Me.lstFiles.ContextMenu = Me.menu_edit_popup
        Me.lstFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstFiles.FullRowSelect = True
        Me.lstFiles.HideSelection = False
        Me.lstFiles.MultiSelect = True
        Me.lstFiles.Location = New System.Drawing.Point(3, 158)
        Me.lstFiles.Name = "lstFiles"
        Me.lstFiles.Size = New System.Drawing.Size(178, 328)
        Me.lstFiles.TabIndex = 57
        Me.lstFiles.UseCompatibleStateImageBehavior = False
        Me.lstFiles.View = System.Windows.Forms.View.Details
        '
        'menu_edit_popup
        '
        Me.menu_edit_popup.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_edit_copy_popup})
        '
        'menu_edit_copy_popup
        '
        Me.menu_edit_copy_popup.Enabled = False
        Me.menu_edit_copy_popup.Index = 0
        Me.menu_edit_copy_popup.Text = "&Copy Files"
        '
        'MonthCalendar
        '
        Me.MonthCalendar.Dock = System.Windows.Forms.DockStyle.Top
        Me.MonthCalendar.Location = New System.Drawing.Point(3, 3)
        Me.MonthCalendar.Name = "MonthCalendar"
        Me.MonthCalendar.TabIndex = 56
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.lstSensor)
        Me.TabPage3.Location = New System.Drawing.Point(4, 4)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(184, 509)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Sensor"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'lstSensor
        '
        Me.lstSensor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstSensor.FullRowSelect = True
        Me.lstSensor.Location = New System.Drawing.Point(3, 3)
        Me.lstSensor.MultiSelect = False
        Me.lstSensor.HideSelection = False
        Me.lstSensor.Name = "lstSensor"
        Me.lstSensor.Size = New System.Drawing.Size(178, 503)
        Me.lstSensor.TabIndex = 57
        Me.lstSensor.UseCompatibleStateImageBehavior = False
        Me.lstSensor.View = System.Windows.Forms.View.Details
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lstConfig)
        Me.TabPage2.Location = New System.Drawing.Point(4, 4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(184, 509)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Config"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lstConfig
        '
        Me.lstConfig.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstConfig.FullRowSelect = True
        Me.lstConfig.LargeImageList = Me.imgSensor
        Me.lstConfig.Location = New System.Drawing.Point(3, 3)
        Me.lstConfig.MultiSelect = False
        Me.lstConfig.HideSelection = False
        Me.lstConfig.Name = "lstConfig"
        Me.lstConfig.Size = New System.Drawing.Size(178, 503)
        Me.lstConfig.SmallImageList = Me.imgSensor
        Me.lstConfig.TabIndex = 6
        Me.lstConfig.UseCompatibleStateImageBehavior = False
        Me.lstConfig.View = System.Windows.Forms.View.Details
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'menu_sel
        '
        Me.menu_sel.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_clip_save, Me.menu_clip_email, Me.menu_still, Me.menu_still_email})
        '
        'menu_clip_save
        '
        Me.menu_clip_save.Index = 0
        Me.menu_clip_save.Text = "Save Clip..."
        '
        'menu_clip_email
        '
        Me.menu_clip_email.Index = 1
        Me.menu_clip_email.Text = "Email Clip..."
        '
        'menu_still
        '
        Me.menu_still.Index = 2
        Me.menu_still.Text = "Save Still Image..."
        '
        'menu_still_email
        '
        Me.menu_still_email.Index = 3
        Me.menu_still_email.Text = "Email Still Image..."
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(196, 403)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(596, 112)
        Me.Panel2.TabIndex = 37
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.graph_panel)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(596, 112)
        Me.Panel3.TabIndex = 58
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 515)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(792, 18)
        Me.StatusBar1.TabIndex = 40
        '
        'm_player
        '
        Me.m_player.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_player.Enabled = True
        Me.m_player.Location = New System.Drawing.Point(196, 0)
        Me.m_player.Name = "m_player"
        Me.m_player.OcxState = CType(resources.GetObject("m_player.OcxState"), System.Windows.Forms.AxHost.State)
        Me.m_player.Size = New System.Drawing.Size(596, 399)
        Me.m_player.TabIndex = 41
        '
        'graph_panel
        '
        Me.graph_panel.AutoScroll = True
        Me.graph_panel.AutoSize = True
        Me.graph_panel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.graph_panel.BackColor = System.Drawing.Color.Black
        Me.graph_panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.graph_panel.ImageBG = Nothing
        Me.graph_panel.ImageFG = Nothing
        Me.graph_panel.Location = New System.Drawing.Point(0, 0)
        Me.graph_panel.Name = "graph_panel"
        Me.graph_panel.Size = New System.Drawing.Size(596, 112)
        Me.graph_panel.TabIndex = 62
        '
        'main_form
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(792, 533)
        Me.Controls.Add(Me.m_player)
        Me.Controls.Add(Me.Splitter2)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Splitter3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.StatusBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.main_menu
        Me.MinimumSize = New System.Drawing.Size(640, 480)
        Me.Name = "main_form"
        Me.Text = "MaxVIEW"
        Me.Panel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.m_player, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region


    ''' <summary>
    ''' Builds the clip, camera and timezone-guess collections and the MRU list before
    ''' InitializeComponent creates the controls, then calls product_label once every control
    ''' exists. main_form_Load is attached with a lambda rather than a Handles clause, so it runs on
    ''' the form's Load event after the constructor has finished.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        bus_clips = New Collection
        sel_cameras = New Collection
        m_timezone_guess = New Collection
        m_mru = New MRU
        InitializeComponent()
        product_label()
        AddHandler Load, Sub() main_form_Load()
    End Sub

    ''' <summary>
    ''' STAThread is required because the form hosts an ActiveX player and uses common dialogs,
    ''' which need a single-threaded apartment; Application.Run blocks until this form closes.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.Run(New main_form)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents main_menu As System.Windows.Forms.MainMenu
    Friend WithEvents menu_file As System.Windows.Forms.MenuItem
    Friend WithEvents menu_file_open As System.Windows.Forms.MenuItem
    Friend WithEvents menu_recent As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_file_save As System.Windows.Forms.MenuItem
    Friend WithEvents menu_file_save_clip As System.Windows.Forms.MenuItem
    Friend WithEvents menu_file_save_still As System.Windows.Forms.MenuItem
    Friend WithEvents menu_file_email As System.Windows.Forms.MenuItem
    Friend WithEvents menu_file_email_clip As System.Windows.Forms.MenuItem
    Friend WithEvents menu_file_email_still As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_update As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_exit As System.Windows.Forms.MenuItem
    Friend WithEvents menu_edit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_options As System.Windows.Forms.MenuItem
    Friend WithEvents menu_view As System.Windows.Forms.MenuItem
    Friend WithEvents menu_view_clip_filter As System.Windows.Forms.MenuItem
    Friend WithEvents menu_view_clip_filter_all As System.Windows.Forms.MenuItem
    Friend WithEvents menu_view_clip_filter_by_date As System.Windows.Forms.MenuItem
    Friend WithEvents menu_view_gps_mapping As System.Windows.Forms.MenuItem
    Friend WithEvents menu_view_vehicle_locator As System.Windows.Forms.MenuItem
    Friend WithEvents menu_view_vehicle_route As System.Windows.Forms.MenuItem
    Friend WithEvents menu_view_vehicle_markers As System.Windows.Forms.MenuItem
    Friend WithEvents menu_view_di As System.Windows.Forms.MenuItem
    Friend WithEvents menu_help As System.Windows.Forms.MenuItem
    Friend WithEvents menu_about As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_support As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_readme As System.Windows.Forms.MenuItem
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents imgSensor As System.Windows.Forms.ImageList
    Friend WithEvents Splitter3 As System.Windows.Forms.Splitter
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents lstFiles As System.Windows.Forms.ListView
    Friend WithEvents menu_edit_popup As System.Windows.Forms.ContextMenu
    Friend WithEvents menu_edit_copy_popup As System.Windows.Forms.MenuItem
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents lstSensor As System.Windows.Forms.ListView
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lstConfig As System.Windows.Forms.ListView
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents menu_sel As System.Windows.Forms.ContextMenu
    Friend WithEvents menu_clip_save As System.Windows.Forms.MenuItem
    Friend WithEvents menu_clip_email As System.Windows.Forms.MenuItem
    Friend WithEvents menu_still As System.Windows.Forms.MenuItem
    Friend WithEvents menu_still_email As System.Windows.Forms.MenuItem
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents graph_panel As zalratix.ScrollImage

    ''' <summary>
    ''' ANSI declaration: the caller must pass a string already sized to cchBuffer, and the return
    ''' value is the length written, or the size needed if the buffer is too small, or 0 on failure.
    ''' </summary>
    Private Declare Function GetLongPathName Lib "kernel32.dll" Alias "GetLongPathNameA" (ByVal lpszShortPath As String, ByVal lpszLongPath As String, ByVal cchBuffer As Integer) As Integer
    ''' <summary>
    ''' Returns a value greater than 32 on success; SW_SHOWDEFAULT (10) lets the launched program
    ''' choose its own window state.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Private Const SW_SHOWDEFAULT As Integer = 10

    ''' <summary>
    ''' Show/hide caption pairs for the GPS menu items; the designer gives each item its SHOW
    ''' caption at startup.
    ''' </summary>
    Private Const SHOW_VEHICLE_LOCATOR As String = "Show Vehicle Locator"
    Private Const HIDE_VEHICLE_LOCATOR As String = "Hide Vehicle Locator"
    Private Const SHOW_VEHICLE_ROUTE As String = "Show Vehicle Route"
    Private Const HIDE_VEHICLE_ROUTE As String = "Hide Vehicle Route"
    Private Const SHOW_VEHICLE_MARKERS As String = "Show Vehicle Markers"
    Private Const HIDE_VEHICLE_MARKERS As String = "Hide Vehicle Markers"

    ''' <summary>
    ''' The values follow the Clip Filter menu order, All Clips at index 0 and By Date at index 1.
    ''' </summary>
    Public Enum ViewType As Integer
        ALL = 0
        FILTER_DATE = 1
    End Enum

    ''' <summary>
    ''' The menu order is Off, Forced, Automatic, but Auto is 255 rather than 2, so a menu index
    ''' cannot be used as the filter value directly.
    ''' </summary>
    Public Enum DeinterlaceFilters As Integer
        nDeinterlaceFilterOff = 0
        nDeinterlaceFilterForced = 1
        nDeinterlaceFilterAuto = 255
    End Enum

    ' Product strings, read from gkproduct.ini by product_label.
    Public product As String = ""
    Public product_short As String = ""
    Public product_my As String = ""
    Public product_flags As String = ""
    Public product_company As String = ""
    Public support_url As String = ""
    Public icon_path As String = ""

    ' The recording folder last opened, ending in a backslash.
    Public gsx_dir As String = ""

    Public sensor_template() As sensor
    Public sensor_ignore_prompt_enabled As Boolean = True
    Public sensor_ignore_prompt_revert As Boolean = False
    ' Readings per second of the busiest sensor from which the user is asked to ignore sensors.
    Public sensor_ignore_prompt_min As Double = 10

    ' Seconds between clips after which sensor states start afresh.
    Public clip_break_time As Double = 60

    ' Options
    Public modriff_size As Integer = 0
    Public subvideo_pause As Boolean = False

    ' Palettes: sensor markers cycle through m_sSensorColour, bus routes through m_BusIDColour.
    Public m_sSensorColour() As String = {"#FF0000", "#00A000", "#0000FF", "#FF8000", "#A000A0"}
    Public m_BusIDColour() As Integer = {&HFF, &HFF00, &HFF0000, &HFFFF}

    ' Graph
    Public time_intervals() As time_interval
    Public time_total As Double
    Public time_min As Double
    Public time_max As Double
    Public graph_bg As Bitmap
    Public graph_fg As Bitmap
    Public graph_sec_per_pixel As Double = 1.0
    Public graph_bus_height As Integer = 50

    Private clip_data As IDataObject
    Private lstFiles_ignore As Boolean
    Private is_closing As Boolean
    Private m_mru As MRU

#Region " Other Events "

    ''' <summary>
    ''' Reloads only the Config list, like dir_open's Config stage but without progress reporting or
    ''' the product check. d must not be Nothing, and a non-empty d must end in a backslash, because
    ''' "config\" is appended with no separator.
    ''' </summary>
    Public Sub config_load_dir(ByVal d As String)
        ' An empty d falls back to the last opened directory, which already ends in a backslash.
        If d.Length <= 0 Then
            d = gsx_dir
        End If

        lstConfig.Items.Clear()
        ' With no sorter, items stay in the order config_load adds them.
        lstConfig.ListViewItemSorter = Nothing
        config_load(d + "config\", lstConfig)
    End Sub

    ''' <summary>
    ''' Opens a recording folder in stages: it loads video\ and then clips\ into the bus clips,
    ''' finishes the clip and sensor setup, optionally loads config\, and then starts playback. The
    ''' progress cancel flag is checked between stages, and any cancel returns at once.
    ''' </summary>
    Public Sub dir_open(ByVal d As String)

        ' Runs before progress starts, so even an immediate cancel leaves the previous recording
        ' cleared while gsx_dir still names the old folder.
        Reset(False)

        prog.Start("Loading Videos", "Reading list of video clips")
        ' d must not be empty, since Substring(-1) throws; the trailing backslash matters because
        ' the subfolder names below are appended directly.
        If d.Substring(d.Length - 1) <> "\" Then d &= "\"

        ' An early exit here skips prog.Done, play and the date sync.
        If prog.Cancelled Then Exit Sub

        ' Each Push is matched by a Pop before the next cancel check, so a finished stage always
        ' leaves the progress nesting balanced.
        prog.Push(0.6, "Videos")
        ' For d = "C:\rec\", this reads "C:\rec\video\", and the next stage reads "C:\rec\clips\".
        bus_clips_load_dir(d + "video\")
        prog.Pop()

        If prog.Cancelled Then Exit Sub

        prog.Push(0.7, "Clips")
        bus_clips_load_dir(d + "clips\")
        ' gsx_dir is updated only once both clip folders have loaded, so a cancel during the
        ' videos stage keeps the previous directory.
        gsx_dir = d
        prog.Pop()

        If prog.Cancelled Then Exit Sub

        prog.Push(0.9, "Sensors")
        Dim ds As String = ""
        If lastView = 1 AndAlso Not m_sVideoDates Is Nothing Then ds = m_sVideoDates(0)
        ' Runs after both clip folders are loaded, so it sees the combined set from video\ and
        ' clips\.
        bus_clips_loaded()

        prog.Pop()

        If prog.Cancelled Then Exit Sub

        ' The video-oem product skips config, matching its open filter, which leaves out *.gsxcfg.
        If Not product_matches("video-oem") Then
            prog.Push(1.0, "Config")
            lstConfig.Items.Clear()
            lstConfig.ListViewItemSorter = Nothing
            config_load(d + "config\", lstConfig)
            prog.Pop()
        End If

        If prog.Cancelled Then Exit Sub

        ' Reached only when no stage was cancelled, so play and the date sync below run only after
        ' a complete load.
        prog.Done()

        play()

        ' lastView 1 is the same value as ViewType.FILTER_DATE. The date control is set again only
        ' when the By Date view was active, after the new clips are in place.
        If lastView = 1 Then
            SetFileDateToControl()
        End If

    End Sub

    ''' <summary>
    ''' Builds a filter from the product strings, lets the user choose one or more files and passes
    ''' the whole selection to file_open. The video-oem filter leaves out *.gsxcfg, so such users
    ''' cannot pick configuration files through the first group.
    ''' </summary>
    Private Sub menu_file_open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_file_open.Click

        Dim ofd As New OpenFileDialog()
        With ofd
            Dim m_sMy As String = product_my
            ' With no product_my pattern, this matches any file with the product_short extension.
            If m_sMy = "" Then m_sMy = "*." & product_short
            If product_matches("video-oem") Then
                ' Filter entries alternate label and pattern, separated by "|", and semicolons
                ' join several patterns inside one group.
                .Filter = "All " & product_short & " Files|" & m_sMy & ";*.avi|" & _
                        product_short & " Directory (" + m_sMy + ")|" + m_sMy + "|" + _
                        product_short & " Video Files (*.avi)|*.avi|" & _
                        product_short & " Database Files (*.db)|*.db|" & _
                        "All Files (*.*)|*.*"
            Else
                .Filter = "All " & product_short & " Files|" & m_sMy & ";*.avi;*.gsxcfg|" & _
                        product_short & " Directory (" & m_sMy & ")|" + m_sMy + "|" + _
                        product_short & " Video Files (*.avi)|*.avi|" & _
                        product_short & " Database Files (*.db)|*.db|" & _
                        product_short & " Configuration Files (*.gsxcfg)|*.gsxcfg|" & _
                        "All Files (*.*)|*.*"
            End If
            ' The dialog opens in the user's Documents folder each time, and RestoreDirectory puts
            ' the process working directory back once it closes.
            .InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            .Multiselect = True
            .CheckPathExists = True
            .Title = "Open SELSAVIO Files"
            .RestoreDirectory = True
            .Multiselect = True
        End With

        ' Cancel leaves all current state untouched; nothing is reset until file_open runs.
        If ofd.ShowDialog() <> DialogResult.OK Then Exit Sub

        ' Multiselect is set, so FileNames holds every chosen file, and one file arrives as a
        ' one-element array.
        file_open(ofd.FileNames)

    End Sub

#End Region

End Class
