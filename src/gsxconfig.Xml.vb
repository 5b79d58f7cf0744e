' The form's configuration XML node is copied into its controls when load is True, and the control
' values are copied back into that node when load is False. config_load_xml walks each setting in
' a fixed order. On load it first fills the control's choice list, often with entries picked by
' m_viewer.product_matches or product_flag. It then calls an xml_load_* helper with the same load
' flag, so the list already holds its choices when the helper sets the control. Up to ten sensor
' rows are shown or hidden from "sensor" child nodes. The menu and button handlers route to
' file_open, file_save, file_save_as and file_dirty, and close the form.
Partial Public Class gsxconfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every path returns True: the hand-written settings wrap their node access in Try blocks that
    ''' swallow any exception, so a missing or non-numeric node leaves that control as it was
    ''' instead of aborting the rest of the load or save.
    ''' </summary>
    Public Function config_load_xml(ByVal load As Boolean, ByVal doc As Xml.XmlDocument, ByVal dom As Xml.XmlNode) As Boolean
        xml_load_text(load, dom, "busid", ctl_busid)
        xml_load_text(load, dom, "pulses_per_mile", ctl_pulses_per_mile)
        ' The timezone choices are read only on load, and nothing writes timezone_list back, so
        ' the list must be filled here before the selected "timezone" value is applied further
        ' down.
        If load Then xml_load_list(load, dom, "timezone_list", ctl_timezone)
        If load Then ctl_backlight_fill()
        xml_load_combo(load, dom, "backlight", ctl_backlight, False)
        If load Then ctl_video_out_fill()
        xml_load_combo(load, dom, "video_output", ctl_video_out, False)

        Dim path As String
        Dim i As Integer

        path = "motion_grid"
        Try
            If load Then
                ' When the node is absent, SelectSingleNode returns Nothing and reading InnerText
                ' throws, which the empty Catch absorbs; a non-numeric value fails in CLng the
                ' same way.
                MotionGrid1.set_on(CLng(dom.SelectSingleNode(path).InnerText))
            Else
                ' On save the node is created if needed, so a document lacking motion_grid gains
                ' it.
                xml_find_or_create_node(dom, path).InnerText = MotionGrid1.on_bits
            End If
        Catch ex As Exception
        End Try

        path = "fullstop"
        Try
            If load Then
                ' Any non-zero number checks the box, e.g. "2" gives Checked = True, while saving
                ' below writes only 1 or 0.
                ctl_fullstop.Checked = Not CLng(dom.SelectSingleNode(path).InnerText) = 0
            Else
                xml_find_or_create_node(dom, path).InnerText = IIf(ctl_fullstop.Checked, 1, 0)
            End If
        Catch ex As Exception
        End Try

        path = "camera_gray"
        Try
            If load Then
                i = CLng(dom.SelectSingleNode(path).InnerText)
                ' Value 0 checks the colour option and 1 checks the gray option; any other number,
                ' e.g. 2, leaves both unchecked.
                ctl_camera_gray_color.Checked = (i = 0)
                ctl_camera_gray.Checked = (i = 1)
            Else
                ' Only the gray box is consulted on save: checked writes "1", anything else writes
                ' "0", so the colour box's state is never stored directly.
                i = IIf(ctl_camera_gray.Checked, 1, 0)
                xml_find_or_create_node(dom, path).InnerText = "" & i
            End If
        Catch ex As Exception
        End Try

        xml_load_text(load, dom, "timezone", ctl_timezone)
        ' ctl_camera_max is also read by ctl_sensor_camera_proto_GotFocus to decide how many
        ' camera numbers each sensor list offers.
        If load Then list_fill(ctl_camera_max, 1, 1, 4)
        xml_load_combo(load, dom, "camera_max", ctl_camera_max, False)

        xml_load_trackbar(load, dom, "hue", ctl_hue, 0, 255)
        ' Each label is refreshed after both load and save; on save it just echoes the current
        ' trackbar value.
        label_hue.Text = ctl_hue.Value
        xml_load_trackbar(load, dom, "brightness", ctl_brightness, 0, 255)
        label_brightness.Text = ctl_brightness.Value
        xml_load_trackbar(load, dom, "saturation", ctl_saturation, 0, 255)
        label_saturation.Text = ctl_saturation.Value
        xml_load_trackbar(load, dom, "contrast", ctl_contrast, 0, 255)
        label_contrast.Text = ctl_contrast.Value

        If load Then
            ctl_startup_mode.Items.Clear()
            ctl_startup_mode.Items.Add(New LabelValue("Record", 0))
            ctl_startup_mode.Items.Add(New LabelValue("Playback", 1))
            ctl_startup_mode.Items.Add(New LabelValue("Standby", 2))
        End If
        xml_load_combo(load, dom, "startup_mode", ctl_startup_mode, False)

        If load Then ctl_audio_fill()
        xml_load_combo(load, dom, "audio", ctl_audio, False)

        If load Then
            ctl_record_quality.Items.Clear()
            ' Hikvision video offers four levels with values 1 to 4, other products two with
            ' values 1 and 2, so a stored 3 or 4 has no matching entry on non-Hikvision products.
            If m_viewer.product_matches("video-hikvision") Then
                ctl_record_quality.Items.Add(New LabelValue("L1", 1))
                ctl_record_quality.Items.Add(New LabelValue("L2", 2))
                ctl_record_quality.Items.Add(New LabelValue("L3", 3))
                ctl_record_quality.Items.Add(New LabelValue("L4", 4))
            Else
                ctl_record_quality.Items.Add(New LabelValue("Standard", 1))
                ctl_record_quality.Items.Add(New LabelValue("Special", 2))
            End If
        End If
        xml_load_combo(load, dom, "record_quality", ctl_record_quality, False)

        If load Then
            ctl_tv_norm.Items.Clear()
            ctl_tv_norm.Items.Add(New LabelValue("PAL", 0))
            ctl_tv_norm.Items.Add(New LabelValue("NTSC", 1))
        End If
        xml_load_combo(load, dom, "tv_norm", ctl_tv_norm, False)

        If load Then ctl_resolution_fill()
        ' The resolution control is stored under the XML name "fields2", not "resolution";
        ' renaming either side breaks round-tripping with existing files.
        xml_load_combo(load, dom, "fields2", ctl_resolution, False)

        If load Then ctl_record_fps_fill()
        xml_load_combo(load, dom, "record_fps", ctl_record_fps, False)
        If load Then
            ctl_subtitle_type.Items.Clear()
            ' The "Text" subtitle type (value 1) exists only when the codec-divx flag is set;
            ' "SRT" (value 2) is always offered.
            If m_viewer.product_flag("codec-divx") Then
                ctl_subtitle_type.Items.Add(New LabelValue("Text", 1))
            End If
            ctl_subtitle_type.Items.Add(New LabelValue("SRT", 2))
        End If
        xml_load_combo(load, dom, "subtitle_type", ctl_subtitle_type, False)
        If load Then
            ctl_subtitle_position.Items.Clear()
            ' Position values are 0 for top and 100 for bottom, not 0 and 1.
            ctl_subtitle_position.Items.Add(New LabelValue("Top", 0))
            ctl_subtitle_position.Items.Add(New LabelValue("Bottom", 100))
        End If
        xml_load_combo(load, dom, "subtitle_position", ctl_subtitle_position, False)

        If load Then
            ctl_metric.Items.Clear()
            ctl_metric.Items.Add(New LabelValue("US", 0))
            ctl_metric.Items.Add(New LabelValue("Metric", 1))
        End If
        xml_load_combo(load, dom, "metric", ctl_metric, False)

        If load Then
            ctl_record_max_size.Items.Clear()
            ctl_record_max_size.Items.Add(New LabelValue("600MB", 600))
            ctl_record_max_size.Items.Add(New LabelValue("1.2GB", 1200))
            ctl_record_max_size.Items.Add(New LabelValue("1.8GB", 1800))
        End If
        xml_load_combo(load, dom, "max_record_size", ctl_record_max_size, False)

        If load Then
            ctl_startup_delay.Items.Clear()
            ctl_startup_delay.Items.Add(New LabelValue("No Delay", 0))
            ' In this list each value is the label's duration in whole minutes, e.g. "01:15:00" is
            ' stored as 75.
            If m_viewer.product_matches("product-viperfish_deep") Then
                ' Viperfish Deep
                ctl_startup_delay.Items.Add(New LabelValue("00:01:00", 1))
                ctl_startup_delay.Items.Add(New LabelValue("00:05:00", 5))
                ctl_startup_delay.Items.Add(New LabelValue("00:10:00", 10))
                ctl_startup_delay.Items.Add(New LabelValue("00:15:00", 15))
                ctl_startup_delay.Items.Add(New LabelValue("00:20:00", 20))
                ctl_startup_delay.Items.Add(New LabelValue("00:25:00", 25))
                ctl_startup_delay.Items.Add(New LabelValue("00:30:00", 30))
                ctl_startup_delay.Items.Add(New LabelValue("00:35:00", 35))
                ctl_startup_delay.Items.Add(New LabelValue("00:40:00", 40))
                ctl_startup_delay.Items.Add(New LabelValue("00:45:00", 45))
                ctl_startup_delay.Items.Add(New LabelValue("00:50:00", 50))
                ctl_startup_delay.Items.Add(New LabelValue("00:55:00", 55))
                ctl_startup_delay.Items.Add(New LabelValue("01:00:00", 60))
                ctl_startup_delay.Items.Add(New LabelValue("01:15:00", 75))
                ctl_startup_delay.Items.Add(New LabelValue("01:30:00", 90))
                ctl_startup_delay.Items.Add(New LabelValue("01:45:00", 105))
                ctl_startup_delay.Items.Add(New LabelValue("02:00:00", 120))
            Else
                ctl_startup_delay.Items.Add(New LabelValue("1", 1))
                list_add(ctl_startup_delay, 5, 5, 70)
            End If
        End If
        ' The startup delay goes through the text helper rather than the combo helper used for
        ' most lists above.
        xml_load_text(load, dom, "startup_delay", ctl_startup_delay)

        If load Then
            ctl_shutdown_delay.Items.Clear()
            ' The "No Extend" entry (0) is left out for any product matching product-viperfish.
            If Not m_viewer.product_matches("product-viperfish") Then
                ctl_shutdown_delay.Items.Add(New LabelValue("No Extend", 0))
            End If
            ' Deep is tested first, so a product that matched both names would get this longer
            ' list, whose values are minutes, e.g. "06:00:00" is 360.
            If m_viewer.product_matches("product-viperfish_deep") Then
                ' Viperfish Deep
                ctl_shutdown_delay.Items.Add(New LabelValue("00:01:00", 1))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:05:00", 5))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:10:00", 10))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:15:00", 15))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:30:00", 30))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:45:00", 45))
                ctl_shutdown_delay.Items.Add(New LabelValue("01:00:00", 60))
                ctl_shutdown_delay.Items.Add(New LabelValue("01:30:00", 90))
                ctl_shutdown_delay.Items.Add(New LabelValue("02:00:00", 120))
                ctl_shutdown_delay.Items.Add(New LabelValue("02:30:00", 150))
                ctl_shutdown_delay.Items.Add(New LabelValue("03:00:00", 180))
                ctl_shutdown_delay.Items.Add(New LabelValue("03:30:00", 210))
                ctl_shutdown_delay.Items.Add(New LabelValue("04:00:00", 240))
                ctl_shutdown_delay.Items.Add(New LabelValue("04:30:00", 270))
                ctl_shutdown_delay.Items.Add(New LabelValue("05:00:00", 300))
                ctl_shutdown_delay.Items.Add(New LabelValue("05:30:00", 330))
                ctl_shutdown_delay.Items.Add(New LabelValue("06:00:00", 360))
            ElseIf m_viewer.product_matches("product-viperfish") Then
                ctl_shutdown_delay.Items.Add(New LabelValue("00:01:00", 1))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:05:00", 5))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:10:00", 10))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:15:00", 15))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:20:00", 20))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:25:00", 25))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:30:00", 30))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:35:00", 35))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:40:00", 40))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:45:00", 45))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:50:00", 50))
                ctl_shutdown_delay.Items.Add(New LabelValue("00:55:00", 55))
                ctl_shutdown_delay.Items.Add(New LabelValue("01:00:00", 60))
                ctl_shutdown_delay.Items.Add(New LabelValue("01:15:00", 75))
                ctl_shutdown_delay.Items.Add(New LabelValue("01:30:00", 90))
                ctl_shutdown_delay.Items.Add(New LabelValue("01:45:00", 105))
                ctl_shutdown_delay.Items.Add(New LabelValue("02:00:00", 120))
            Else
                ctl_shutdown_delay.Items.Add(New LabelValue("1", 1))
                list_add(ctl_shutdown_delay, 5, 5, 70)
            End If
            ' "Always On" with value 255 is appended after whichever list was built above, so it
            ' is always the last entry.
            If m_viewer.product_matches("product-viperfish") Then
                ctl_shutdown_delay.Items.Add(New LabelValue("Always On", 255))
            End If
        End If
        xml_load_text(load, dom, "shutdown_delay", ctl_shutdown_delay)

        ' Dwell and motion-delay lists are built with identical list_fill arguments.
        If load Then list_fill(ctl_camera_dwell, 0, 5, 75)
        xml_load_text(load, dom, "camera_dwell", ctl_camera_dwell)

        If load Then list_fill(ctl_record_motion_delay, 0, 5, 75)
        xml_load_text(load, dom, "record_motion_delay", ctl_record_motion_delay)

        ' The sensor camera column heading is hidden for non-Hauppauge video; nothing in this
        ' method makes it visible again.
        If Not m_viewer.product_matches("video-hauppauge") Then
            lbl_sensor_camera.Visible = False
        End If

        Dim bpin As String
        Dim sd As Xml.XmlNode
        ' Sensor slots 0 to 9 are checked, with each one's node found by its idx attribute, e.g. i
        ' = 3 selects sensor[@idx="3"].
        For i = 0 To 9
            ' bpin and sd are reset every pass so a lookup that throws cannot leave the previous
            ' sensor's values behind.
            bpin = ""
            sd = Nothing
            Try
                sd = dom.SelectSingleNode("sensor[@idx=""" & i & """]")
                bpin = sd.SelectSingleNode("bpin").InnerText
            Catch ex As Exception
            End Try
            ' A row is shown only when the sensor node exists and its bpin text is non-empty; a
            ' missing node leaves bpin as "" so the row is hidden.
            If Not sd Is Nothing And bpin <> "" Then
                ' The displayed sensor number is one-based: idx 0 appears as "1".
                ctl_sensor_idx(i).Text = (i + 1).ToString
                xml_load_text(load, sd, "name", ctl_sensor_name(i))
                If m_viewer.product_matches("video-hauppauge") Then
                    ' On load a "default" entry with value 0 is added first, so camera numbers
                    ' follow it.
                    If load Then ctl_sensor_camera(i).Items.Add(New LabelValue("default", 0))
                    xml_load_combo(load, sd, "camera", ctl_sensor_camera(i), True)
                Else
                    ' On non-Hauppauge products the camera picker is hidden even for sensors that
                    ' are present.
                    ctl_sensor_camera(i).Visible = False
                End If
            Else
                ctl_sensor_idx(i).Visible = False
                ctl_sensor_name(i).Visible = False
                ctl_sensor_camera(i).Visible = False
            End If
        Next

        If load Then ctl_countdown_trigger_fill()
        xml_load_combo(load, dom, "countdown_trigger", ctl_countdown_trigger, False)

        If load Then
            ctl_countdown_time.Items.Clear()
            ' Values are minutes of the label's hh:mm:ss duration, e.g. "24:00:00" is 1440; "Off"
            ' is 0.
            ctl_countdown_time.Items.Add(New LabelValue("Off", 0))
            ctl_countdown_time.Items.Add(New LabelValue("00:01:00", 1))
            ctl_countdown_time.Items.Add(New LabelValue("00:05:00", 5))
            ctl_countdown_time.Items.Add(New LabelValue("00:10:00", 10))
            ctl_countdown_time.Items.Add(New LabelValue("00:15:00", 15))
            ctl_countdown_time.Items.Add(New LabelValue("00:20:00", 20))
            ctl_countdown_time.Items.Add(New LabelValue("00:25:00", 25))
            ctl_countdown_time.Items.Add(New LabelValue("00:30:00", 30))
            ctl_countdown_time.Items.Add(New LabelValue("00:35:00", 35))
            ctl_countdown_time.Items.Add(New LabelValue("00:40:00", 40))
            ctl_countdown_time.Items.Add(New LabelValue("00:45:00", 45))
            ctl_countdown_time.Items.Add(New LabelValue("00:50:00", 50))
            ctl_countdown_time.Items.Add(New LabelValue("00:55:00", 55))
            ctl_countdown_time.Items.Add(New LabelValue("01:00:00", 60))
            ctl_countdown_time.Items.Add(New LabelValue("01:30:00", 90))
            ctl_countdown_time.Items.Add(New LabelValue("02:00:00", 120))
            ctl_countdown_time.Items.Add(New LabelValue("02:30:00", 150))
            ctl_countdown_time.Items.Add(New LabelValue("03:00:00", 180))
            ctl_countdown_time.Items.Add(New LabelValue("03:30:00", 210))
            ctl_countdown_time.Items.Add(New LabelValue("04:00:00", 240))
            ctl_countdown_time.Items.Add(New LabelValue("04:30:00", 270))
            ctl_countdown_time.Items.Add(New LabelValue("05:00:00", 300))
            ctl_countdown_time.Items.Add(New LabelValue("06:00:00", 360))
            ctl_countdown_time.Items.Add(New LabelValue("07:00:00", 420))
            ctl_countdown_time.Items.Add(New LabelValue("08:00:00", 480))
            ctl_countdown_time.Items.Add(New LabelValue("09:00:00", 540))
            ctl_countdown_time.Items.Add(New LabelValue("10:00:00", 600))
            ctl_countdown_time.Items.Add(New LabelValue("11:00:00", 660))
            ctl_countdown_time.Items.Add(New LabelValue("12:00:00", 720))
            ctl_countdown_time.Items.Add(New LabelValue("13:00:00", 780))
            ctl_countdown_time.Items.Add(New LabelValue("14:00:00", 840))
            ctl_countdown_time.Items.Add(New LabelValue("15:00:00", 900))
            ctl_countdown_time.Items.Add(New LabelValue("16:00:00", 960))
            ctl_countdown_time.Items.Add(New LabelValue("17:00:00", 1020))
            ctl_countdown_time.Items.Add(New LabelValue("18:00:00", 1080))
            ctl_countdown_time.Items.Add(New LabelValue("19:00:00", 1140))
            ctl_countdown_time.Items.Add(New LabelValue("20:00:00", 1200))
            ctl_countdown_time.Items.Add(New LabelValue("21:00:00", 1260))
            ctl_countdown_time.Items.Add(New LabelValue("22:00:00", 1320))
            ctl_countdown_time.Items.Add(New LabelValue("23:00:00", 1380))
            ctl_countdown_time.Items.Add(New LabelValue("24:00:00", 1440))
        End If
        xml_load_combo(load, dom, "countdown_timer", ctl_countdown_time, False)

        If load Then
            ctl_alarm_notify.Items.Clear()
            ctl_alarm_notify.Items.Add(New LabelValue("None", 0))
            ' Only two notify values exist, 0 for none and 5 for record.
            ctl_alarm_notify.Items.Add(New LabelValue("Record", 5))
        End If
        xml_load_combo(load, dom, "alarm_notify", ctl_alarm_notify, False)

        If load Then
            ctl_alarm_duration.Items.Clear()
            ' Alarm duration values are seconds, unlike the minute-based delay lists above:
            ' "00:30:00" is 1800; "Extent" is 0.
            ctl_alarm_duration.Items.Add(New LabelValue("Extent", 0))
            ctl_alarm_duration.Items.Add(New LabelValue("00:00:05", 5))
            ctl_alarm_duration.Items.Add(New LabelValue("00:00:10", 10))
            ctl_alarm_duration.Items.Add(New LabelValue("00:00:20", 20))
            ctl_alarm_duration.Items.Add(New LabelValue("00:00:30", 30))
            ctl_alarm_duration.Items.Add(New LabelValue("00:00:40", 40))
            ctl_alarm_duration.Items.Add(New LabelValue("00:00:50", 50))
            ctl_alarm_duration.Items.Add(New LabelValue("00:01:00", 60))
            ctl_alarm_duration.Items.Add(New LabelValue("00:02:00", 120))
            ctl_alarm_duration.Items.Add(New LabelValue("00:03:00", 180))
            ctl_alarm_duration.Items.Add(New LabelValue("00:04:00", 240))
            ctl_alarm_duration.Items.Add(New LabelValue("00:05:00", 300))
            ctl_alarm_duration.Items.Add(New LabelValue("00:10:00", 600))
            ctl_alarm_duration.Items.Add(New LabelValue("00:15:00", 900))
            ctl_alarm_duration.Items.Add(New LabelValue("00:20:00", 1200))
            ctl_alarm_duration.Items.Add(New LabelValue("00:25:00", 1500))
            ctl_alarm_duration.Items.Add(New LabelValue("00:30:00", 1800))
        End If
        xml_load_combo(load, dom, "alarm_duration", ctl_alarm_duration, False)

        If load Then
            ctl_alarm_delay.Items.Clear()
            ' Also in seconds, e.g. "02:00:00" is 7200; "No Delay" is 0.
            ctl_alarm_delay.Items.Add(New LabelValue("No Delay", 0))
            ctl_alarm_delay.Items.Add(New LabelValue("00:00:05", 5))
            ctl_alarm_delay.Items.Add(New LabelValue("00:00:10", 10))
            ctl_alarm_delay.Items.Add(New LabelValue("00:00:20", 20))
            ctl_alarm_delay.Items.Add(New LabelValue("00:00:30", 30))
            ctl_alarm_delay.Items.Add(New LabelValue("00:00:40", 40))
            ctl_alarm_delay.Items.Add(New LabelValue("00:00:50", 50))
            ctl_alarm_delay.Items.Add(New LabelValue("00:01:00", 60))
            ctl_alarm_delay.Items.Add(New LabelValue("00:02:00", 120))
            ctl_alarm_delay.Items.Add(New LabelValue("00:03:00", 180))
            ctl_alarm_delay.Items.Add(New LabelValue("00:04:00", 240))
            ctl_alarm_delay.Items.Add(New LabelValue("00:05:00", 300))
            ctl_alarm_delay.Items.Add(New LabelValue("00:10:00", 600))
            ctl_alarm_delay.Items.Add(New LabelValue("00:15:00", 900))
            ctl_alarm_delay.Items.Add(New LabelValue("00:20:00", 1200))
            ctl_alarm_delay.Items.Add(New LabelValue("00:25:00", 1500))
            ctl_alarm_delay.Items.Add(New LabelValue("00:30:00", 1800))
            ctl_alarm_delay.Items.Add(New LabelValue("00:35:00", 2100))
            ctl_alarm_delay.Items.Add(New LabelValue("00:40:00", 2400))
            ctl_alarm_delay.Items.Add(New LabelValue("00:45:00", 2700))
            ctl_alarm_delay.Items.Add(New LabelValue("00:50:00", 3000))
            ctl_alarm_delay.Items.Add(New LabelValue("00:55:00", 3300))
            ctl_alarm_delay.Items.Add(New LabelValue("01:00:00", 3600))
            ctl_alarm_delay.Items.Add(New LabelValue("01:15:00", 4500))
            ctl_alarm_delay.Items.Add(New LabelValue("01:30:00", 5400))
            ctl_alarm_delay.Items.Add(New LabelValue("01:45:00", 6300))
            ctl_alarm_delay.Items.Add(New LabelValue("02:00:00", 7200))
        End If
        xml_load_combo(load, dom, "alarm_delay", ctl_alarm_delay, False)

        ' Battery trackbars hold tenths, so the label shows the value divided by ten, e.g. 144
        ' becomes "14.4"; each trackbar gets its own min and max range.
        xml_load_trackbar(load, dom, "batt_intVmin", ctl_intVmin, 134, 144)
        label_intVmin.Text = ctl_intVmin.Value / 10
        xml_load_trackbar(load, dom, "batt_intVmax", ctl_intVmax, 140, 170)
        label_intVmax.Text = ctl_intVmax.Value / 10
        xml_load_trackbar(load, dom, "batt_extVmin", ctl_extVmin, 100, 140)
        label_extVmin.Text = ctl_extVmin.Value / 10
        xml_load_trackbar(load, dom, "batt_extVmax", ctl_extVmax, 140, 240)
        label_extVmax.Text = ctl_extVmax.Value / 10
        ' Line levels are shown as the raw 0 to 100 trackbar value.
        xml_load_trackbar(load, dom, "line_in", ctl_lineIn, 0, 100)
        label_lineIn.Text = ctl_lineIn.Value
        xml_load_trackbar(load, dom, "line_out", ctl_lineOut, 0, 100)
        label_lineOut.Text = ctl_lineOut.Value

        If load Then
            ' "None" (value 0) is added after the filled list, so it appears last rather than
            ' first.
            list_fill(ctl_dhcp_refresh, 5, 1, 30)
            ctl_dhcp_refresh.Items.Add(New LabelValue("None", 0))
        End If
        xml_load_text(load, dom, "dhcp_refresh", ctl_dhcp_refresh)

        Return True
    End Function

    Private Sub lst_timezones_Change()
        ' Marks the configuration as changed.
        Call file_dirty(True)
    End Sub

    Private Sub lst_timezones_Click()
        ' Same dirty marking as the change handler.
        Call file_dirty(True)
    End Sub

    ''' <summary>
    ''' The camera list is rebuilt every time it gains focus, so it always reflects the current
    ''' camera_max choice.
    ''' </summary>
    Private Sub ctl_sensor_camera_proto_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctl_sensor_camera_proto.GotFocus
        Dim ctl As ComboBox = CType(sender, ComboBox)
        Dim val As String = ""
        Dim i As Integer
        Try
            ' The current text is remembered before clearing so the same camera can be reselected
            ' afterwards.
            val = ctl.Text
        Catch ex As Exception
        End Try
        ctl.Items.Clear()
        ctl.Items.Add(New LabelValue("default", 0))
        ' Selecting "default" first means an old text that no longer matches any camera falls back
        ' to default.
        ctl.SelectedIndex = 0
        Try
            ' The Integer assignment fails on non-numeric text such as an empty box; the Catch
            ' then sets camera_max to 0, which yields only the default entry.
            i = ctl_camera_max.Text
        Catch ex As Exception
            ctl_camera_max.Text = 0
        End Try
        ' Camera numbers start at 1 because index 0 is "default", so camera i sits at index i:
        ' with camera_max 4 and old text "3", the items are default,1,2,3,4 and index 3 is
        ' selected.
        For i = 1 To Int(ctl_camera_max.Text)
            ctl.Items.Add(New LabelValue(i, i))
            If i.ToString = val Then ctl.SelectedIndex = i
        Next
    End Sub

    Private Sub mnu_open_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Opening is delegated to file_open.
        file_open()
    End Sub

    Private Sub mnu_save_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_save.Click
        file_save()
    End Sub

    Private Sub mnu_save_as_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_save_as.Click
        file_save_as("")
    End Sub

    Private Sub mnu_close_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_close.Click
        Me.Close()
    End Sub

    Private Sub cmd_save_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_save.Click
        ' The form closes only when file_save returns True, so a failed or abandoned save keeps it
        ' open.
        If file_save() Then Me.Close()
    End Sub

    Private Sub cmd_apply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_apply.Click
        ' Apply saves but leaves the form open for further edits.
        file_save()
    End Sub

    Private Sub cmd_cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_cancel.Click
        ' Cancel closes the form without calling file_save.
        Me.Close()
    End Sub

    Private Sub onchanged_dirty(ByVal sender As Object, ByVal e As EventArgs)
        ' Generic change handler that any control event can share to flag the configuration as
        ' modified.
        file_dirty(True)
    End Sub
End Class
