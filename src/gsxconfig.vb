' Builds a settings dialog whose sensor tab has ten rows, each made of an index label, a name box
' and a camera drop-down, cloned at runtime from three designer prototype controls. The
' constructor must call InitializeComponent first, because the prototypes' sizes, positions and
' parents are read from it. It then creates the XML document, calls product_label, lays out the
' rows and attaches their change handlers. Form_Load is called last, once every row exists. The
' three row arrays are indexed in parallel, so the same index names the label, box and combo of
' one row.
Imports System.IO.Ports

Partial Public Class gsxconfig
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected m_viewer As main_form
    ''' <summary>
    ''' Created in the constructor before product_label and Form_Load are called, so it is already
    ''' non-null when they run.
    ''' </summary>
    Protected m_dom As System.Xml.XmlDocument

    Public Sub New(ByVal viewer As zalratix.main_form)
        MyBase.New()
        InitializeComponent()
        ' Mono takes the menu's height out of a dialog's client area again when the window of a
        ' form without a control box is made, cutting off the button row; the designed height
        ' is set again once the form loads.
        Dim designed_height As Integer = ClientSize.Height
        ' The lambda captures the local variable, so the value restored is the height read right
        ' after InitializeComponent. Only the height is reset; the width the form has at load time
        ' is kept.
        AddHandler Load, Sub() ClientSize = New Size(ClientSize.Width, designed_height)

        m_viewer = viewer
        '
        ' declare XML document object
        '
        m_dom = New System.Xml.XmlDocument()
        ' Called after m_dom exists and before the sensor rows are built, so it cannot rely on any
        ' of the cloned row controls.
        product_label()

        Dim i As Integer
        Dim offset As Long

        ' Each row's step is the prototype label's height plus an 8-pixel gap. Row i sits i steps
        ' below the prototypes, so row 0 lies exactly over them. For example, a 20-pixel label
        ' gives a step of 28, placing row 3 at the prototype Y plus 84. The step is a Long, so
        ' offset * i is computed as Long and CInt narrows it back for Point.
        offset = ctl_sensor_idx_proto.Size.Height + 8
        ' ctl_sensor_name is declared with upper bound 9, so this loop runs ten times for indices
        ' 0 to 9. The other two arrays are only indexed correctly because they are declared with
        ' the same bound.
        For i = 0 To UBound(ctl_sensor_name)
            ctl_sensor_idx(i) = New Label
            ctl_sensor_idx(i).Size = ctl_sensor_idx_proto.Size
            ctl_sensor_idx(i).Location = New Point( _
                            ctl_sensor_idx_proto.Location.X, _
                            CInt(ctl_sensor_idx_proto.Location.Y + offset * i))
            ' Setting Parent places the clone in the same container as its prototype, so it
            ' appears on that page and moves with it.
            ctl_sensor_idx(i).Parent = ctl_sensor_idx_proto.Parent
            ctl_sensor_idx(i).Show()
            ' Text changes on the index label and the camera combo both go to onchanged_dirty.
            ' Name boxes get their own handler, ctl_sensor_name_TextChanged, instead.
            AddHandler ctl_sensor_idx(i).TextChanged, AddressOf onchanged_dirty
            ctl_sensor_name(i) = New TextBox
            ctl_sensor_name(i).Size = ctl_sensor_name_proto.Size
            ctl_sensor_name(i).Location = New Point( _
                            ctl_sensor_name_proto.Location.X, _
                            CInt(ctl_sensor_name_proto.Location.Y + offset * i))
            ctl_sensor_name(i).Parent = ctl_sensor_name_proto.Parent
            ctl_sensor_name(i).Show()
            AddHandler ctl_sensor_name(i).TextChanged, AddressOf ctl_sensor_name_TextChanged
            ctl_sensor_camera(i) = New ComboBox
            ctl_sensor_camera(i).Size = ctl_sensor_camera_proto.Size
            ctl_sensor_camera(i).Location = New Point( _
                            ctl_sensor_camera_proto.Location.X, _
                            CInt(ctl_sensor_camera_proto.Location.Y + offset * i))
            ' DropDownList lets the user pick only from the listed items, not type free text. Text
            ' changes therefore come only from a selection or from code.
            ctl_sensor_camera(i).DropDownStyle = ComboBoxStyle.DropDownList
            ctl_sensor_camera(i).Parent = ctl_sensor_camera_proto.Parent
            ctl_sensor_camera(i).Show()
            ' Every row's combo shares the same GotFocus handler, named after the prototype. The
            ' row index stored in Tag is what lets that handler tell which row raised it. It must
            ' be set before the handler is attached so the value is present on the first focus.
            ctl_sensor_camera(i).Tag = i
            AddHandler ctl_sensor_camera(i).GotFocus, AddressOf ctl_sensor_camera_proto_GotFocus
            AddHandler ctl_sensor_camera(i).TextChanged, AddressOf onchanged_dirty
        Next
        ' This runs only after all ten rows and their handlers are in place. Any text it sets on
        ' the row controls therefore raises TextChanged into the handlers just attached. It is a
        ' direct call from the constructor, separate from the Load event lambda added above.
        Form_Load()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only for an explicit Dispose call, not during finalization. Only in
        ' that case are the designer's components released. The cloned row controls are not in
        ' that container; they belong to their parent's control collection.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents tab_general As System.Windows.Forms.TabPage
    Friend WithEvents tab_sensors As System.Windows.Forms.TabPage
    Friend WithEvents ctl_busid As System.Windows.Forms.TextBox
    Friend WithEvents ctl_sensor_camera_proto As System.Windows.Forms.ComboBox
    Friend WithEvents ctl_sensor_name_proto As System.Windows.Forms.TextBox
    Friend WithEvents ctl_sensor_idx_proto As System.Windows.Forms.Label
    Friend WithEvents ctl_camera_max As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ctl_startup_delay As System.Windows.Forms.ComboBox
    Friend WithEvents ctl_shutdown_delay As System.Windows.Forms.ComboBox
    Friend WithEvents ctl_camera_dwell As System.Windows.Forms.ComboBox
    Friend WithEvents cmd_save As System.Windows.Forms.Button
    Friend WithEvents cmd_apply As System.Windows.Forms.Button
    Friend WithEvents cmd_cancel As System.Windows.Forms.Button
    Friend WithEvents dlg_open As System.Windows.Forms.OpenFileDialog
    Friend WithEvents mnu_file As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_save As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_save_as As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_close As System.Windows.Forms.MenuItem
    Friend WithEvents lbl_pulses_per_mile As System.Windows.Forms.Label
    Friend WithEvents ctl_pulses_per_mile As System.Windows.Forms.TextBox
    Friend WithEvents lbl_busid As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ctl_tv_norm As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ctl_subtitle_type As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents ctl_subtitle_position As System.Windows.Forms.ComboBox
    Friend WithEvents ctl_brightness As System.Windows.Forms.TrackBar
    Friend WithEvents ctl_contrast As System.Windows.Forms.TrackBar
    Friend WithEvents ctl_hue As System.Windows.Forms.TrackBar
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents ctl_saturation As System.Windows.Forms.TrackBar
    Friend WithEvents tab_video As System.Windows.Forms.TabPage
    Friend WithEvents tab_record As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ctl_record_quality As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ctl_metric As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents ctl_timezone As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents tab_motion As System.Windows.Forms.TabPage
    Friend WithEvents lbl_record_motion_delay As System.Windows.Forms.Label
    Friend WithEvents ctl_record_motion_delay As System.Windows.Forms.ComboBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents ctl_record_fps As System.Windows.Forms.ComboBox
    Friend WithEvents MotionGrid1 As zalratix.MotionGrid
    Friend WithEvents ctl_startup_mode As System.Windows.Forms.ComboBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents ctl_audio As System.Windows.Forms.ComboBox
    Friend WithEvents ctl_camera_gray_color As System.Windows.Forms.RadioButton
    Friend WithEvents ctl_camera_gray As System.Windows.Forms.RadioButton
    Friend WithEvents ctl_fullstop As System.Windows.Forms.CheckBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents ctl_record_max_size As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_sensor_camera As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents ctl_resolution As System.Windows.Forms.ComboBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents ctl_backlight As System.Windows.Forms.ComboBox
    Friend WithEvents label_brightness As System.Windows.Forms.Label
    Friend WithEvents label_contrast As System.Windows.Forms.Label
    Friend WithEvents label_hue As System.Windows.Forms.Label
    Friend WithEvents label_saturation As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents ctl_video_out As System.Windows.Forms.ComboBox
    Friend WithEvents tab_timers As System.Windows.Forms.TabPage
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents ctl_countdown_time As System.Windows.Forms.ComboBox
    Friend WithEvents ctl_countdown_trigger As System.Windows.Forms.ComboBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents ctl_alarm_duration As System.Windows.Forms.ComboBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents ctl_alarm_notify As System.Windows.Forms.ComboBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents ctl_alarm_delay As System.Windows.Forms.ComboBox
    Friend WithEvents tab_battery As System.Windows.Forms.TabPage
    Friend WithEvents group_internal As System.Windows.Forms.GroupBox
    Friend WithEvents group_external As System.Windows.Forms.GroupBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents ctl_intVmin As System.Windows.Forms.TrackBar
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents ctl_extVmin As System.Windows.Forms.TrackBar
    Friend WithEvents label_intVmin As System.Windows.Forms.Label
    Friend WithEvents label_extVmin As System.Windows.Forms.Label
#End Region

#Region "Designer"
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents ctl_intVmax As System.Windows.Forms.TrackBar
    Friend WithEvents label_intVmax As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents ctl_extVmax As System.Windows.Forms.TrackBar
    Friend WithEvents label_extVmax As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents ctl_lineIn As System.Windows.Forms.TrackBar
    Friend WithEvents label_lineOut As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents ctl_lineOut As System.Windows.Forms.TrackBar
    Friend WithEvents label_lineIn As System.Windows.Forms.Label
    Friend WithEvents tab_network As System.Windows.Forms.TabPage
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents ctl_dhcp_refresh As System.Windows.Forms.ComboBox
#End Region

    Private file_is_dirty As Boolean
    Public file_path As String
    ''' <summary>
    ''' Each array has ten elements, indexed 0 to 9, and every element is Nothing until the
    ''' constructor fills it. The index labels, name boxes and camera combos line up by index, one
    ''' row per index.
    ''' </summary>
    Private ctl_sensor_camera(9) As System.Windows.Forms.ComboBox
    Private ctl_sensor_name(9) As System.Windows.Forms.TextBox
    Private ctl_sensor_idx(9) As System.Windows.Forms.Label

End Class
