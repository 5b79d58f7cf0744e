' Handles the main form's menu commands and keeps the options, the clip lists and the player's
' playlist in step. Options live under a per-user registry key: options_load fills sensor_template
' and the scalar settings, options_save writes them back, and options_changed saves them and
' copies each sensor's display_bar onto every loaded clip. The View items toggle GPS map layers,
' reading the current state from registry getters and storing it again after each toggle. The clip
' and still commands pause the player, find the clip under the selection, and save or mail it,
' with the progress form blocking a second clip save. bus_clips_load_list turns files into
' VideoClip objects, groups them by bus id in bus_clips, then rebuilds the playlist and lstFiles
' from all of bus_clips.
Partial Class main_form
    Inherits System.Windows.Forms.Form

    '
    ' lstConfig methods
    '

    Private Sub lstConfig_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstConfig.SelectedIndexChanged

    End Sub 'lstConfig_SelectedIndexChanged

    '
    ' Options menu
    '

    Private Sub mnu_options_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_options.Click

        ' The pause is pushed before the modal dialog and popped after it; ShowDialog blocks until
        ' the options form closes, so playback stays paused for the whole time the options are
        ' open.
        pause_push()

        ' The options form gets this form, so it can reach back to the option fields and
        ' options_changed.
        Dim x As New form_options(Me)
        x.ShowDialog()

        pause_pop()

    End Sub 'mnu_options_Click

    '
    ' View menu (video-views depend on the video-clip selected in the tree-view)
    '

    Private Sub menu_view_gps_mapping_show_Click(sender As System.Object, e As System.EventArgs) Handles menu_view_gps_mapping_show.Click
        ' The menu item's own text serves as the map state. Text that matches neither constant
        ' leaves the map as it is.
        If menu_view_gps_mapping_show.Text.Equals(SHOW_GPS_MAP) Then
            ShowGPS()
        ElseIf menu_view_gps_mapping_show.Text.Equals(HIDE_GPS_MAP) Then
            HideGPS()
        End If
    End Sub

    Private Sub menu_view_vehicle_locator_Click(sender As System.Object, e As System.EventArgs) Handles menu_view_vehicle_locator.Click
        ' The current state comes from the stored registry value, not from m_bShowVehicleLocator,
        ' so a True stored value means the locator is shown now and this click hides it.
        If (GetVehicleLocatorKey()) Then
            ' Return to false, i.e do not show the toolbar
            m_bShowVehicleLocator = False
            menu_view_vehicle_locator.Text = SHOW_VEHICLE_LOCATOR
            ' Hide just the vehicle location
            If (Not m_form_gps Is Nothing) Then
                ' With no GPS form open only the flag and the menu text change. The new state is
                ' applied when the map is shown later.
                m_form_gps.HideVehicleLocation()
            End If
        Else
            ' Return to true, i.e show the toolbar
            m_bShowVehicleLocator = True
            menu_view_vehicle_locator.Text = HIDE_VEHICLE_LOCATOR
            ' Show the vehicle location if required
            If (Not m_form_gps Is Nothing) Then
                m_form_gps.ShowVehicleLocation()
            End If
        End If
        ' Save the map tool-strip state in registry
        SetVehicleLocatorKey()
    End Sub 'menu_view_vehicle_locator_Click

    Private Sub menu_view_vehicle_route_Click(sender As System.Object, e As System.EventArgs) Handles menu_view_vehicle_route.Click
        ' The same registry-driven toggle as the locator, but showing a route first checks whether
        ' routes were ever built.
        If (GetVehicleRouteKey()) Then
            ' Return to false, i.e do not show the toolbar
            m_bShowVehicleRoute = False
            menu_view_vehicle_route.Text = SHOW_VEHICLE_ROUTE
            ' Hide the vehicle route
            If (Not m_form_gps Is Nothing) Then
                m_form_gps.HideRoutes()
            End If
        Else
            ' Return to true, i.e show the toolbar
            m_bShowVehicleRoute = True
            menu_view_vehicle_route.Text = HIDE_VEHICLE_ROUTE
            ' Show the vehicle route if required
            If (Not m_form_gps Is Nothing) Then
                ' Routes that already exist are only made visible again. Otherwise AddRoutes
                ' builds them, so the first show after the map opens pays the build cost.
                If (m_form_gps.HasRoutes()) Then
                    m_form_gps.ShowRoutes()
                Else
                    AddRoutes()
                End If
            End If
        End If
        ' Save the map tool-strip state in registry
        SetVehicleRouteKey()
    End Sub 'menu_view_vehicle_route_Click

    Private Sub menu_view_vehicle_markers_Click(sender As System.Object, e As System.EventArgs) Handles menu_view_vehicle_markers.Click
        ' Markers follow the same pattern as routes: the stored value decides the direction, and
        ' existing markers are reshown rather than rebuilt.
        If (GetVehicleMarkersKey()) Then
            ' Return to false, i.e do not show the toolbar
            m_bShowVehicleMarkers = False
            menu_view_vehicle_markers.Text = SHOW_VEHICLE_MARKERS
            ' Hide just the vehicle locations
            If (Not m_form_gps Is Nothing) Then
                m_form_gps.HideMarkers()
            End If
        Else
            ' Return to true, i.e show the toolbar
            m_bShowVehicleMarkers = True
            menu_view_vehicle_markers.Text = HIDE_VEHICLE_MARKERS
            ' Show the vehicle locations if required
            If (Not m_form_gps Is Nothing) Then
                ' If HasMarkers is False, AddMarkers creates the markers instead of ShowMarkers.
                If (m_form_gps.HasMarkers()) Then
                    m_form_gps.ShowMarkers()
                Else
                    AddMarkers()
                End If
            End If
        End If
        ' Save the map tool-strip state in registry
        SetVehicleMarkersKey()
    End Sub 'menu_view_vehicle_markers_Click

    '
    ' Options support
    '

    Public Function registry_key() As String
        ' Gives a path relative to HKEY_CURRENT_USER of the form Software\company\product.
        ' options_key and the per-sensor keys hang below it.
        Return "Software\" + product_company + "\" + product_name
    End Function 'registry_key

    Public Function options_key() As String
        ' All option values sit in an options subkey, and each sensor gets its own child key,
        ' sensor_display_0, sensor_display_1 and so on.
        Return registry_key() + "\options"
    End Function 'options_key

    Public Sub options_save()
        Dim key As String = options_key()
        Try
            ' CreateSubKey opens the key, or creates it if it is missing, with write access, so
            ' the first save works on a machine with no stored options.
            Dim reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(key)
            If Not reg Is Nothing Then
                ' options_load reads the per-sensor subkeys only when this version value is at
                ' least 1.
                reg.SetValue("options_version", 1)
                reg.SetValue("modriff_size", modriff_size)
                reg.SetValue("subvideo_pause", subvideo_pause)
                reg.SetValue("sensor_ignore", sensor_ignore)
                reg.SetValue("sensor_display_count", sensor_template.Length)
                ' One subkey is written per template sensor, numbered by index. options_load reads
                ' them back by the same index.
                For si As Integer = 0 To sensor_template.Length - 1
                    Dim reg_sensor_display As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(key & "\sensor_display_" & si)
                    reg_sensor_display.SetValue("name", sensor_template(si).name)
                    reg_sensor_display.SetValue("display_bar", sensor_template(si).display_bar)
                    reg_sensor_display.SetValue("label", sensor_template(si).label)
                    ' A sensor with no marker character gets the first letter of its label, and
                    ' the template is updated in memory as well as in the registry.
                    If sensor_template(si).markerChar.Equals(Char.MinValue) Then sensor_template(si).markerChar = (sensor_template(si).label.Substring(0, 1))
                    reg_sensor_display.SetValue("marker", sensor_template(si).markerChar)
                    ' In VB, comparing a string to Nothing also matches an empty string, so a
                    ' blank colour counts as unset. The palette is cycled by index: with 5
                    ' colours, sensor 7 takes entry 2.
                    If sensor_template(si).markerColour = Nothing Then sensor_template(si).markerColour = m_sSensorColour(si Mod m_sSensorColour.Length)
                    reg_sensor_display.SetValue("marker colour", sensor_template(si).markerColour)
                    reg_sensor_display.Close()
                Next
                ' Any registry or conversion failure is swallowed, so saving never interrupts the
                ' UI. A failure part way leaves the keys written so far in place.
                reg.Close()
            End If

        Catch ex As Exception
        End Try
    End Sub 'options_save

    Public Sub options_load()
        Dim di As Integer
        Dim key As String = options_key()
        Try
            ' OpenSubKey opens read-only and returns Nothing when no options were ever saved.
            Dim Reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(key)
            If Reg Is Nothing Then
                ' With nothing stored, only the marker defaults are set. The scalar options keep
                ' their current in-memory values.
                For si As Integer = 0 To sensor_template.Length - 1
                    sensor_template(si).markerChar = (sensor_template(si).label.Substring(0, 1))
                    sensor_template(si).markerColour = m_sSensorColour(si Mod m_sSensorColour.Length)
                Next
                Exit Sub
            End If
            ' Each GetValue falls back to the current field value, so a missing entry leaves that
            ' option unchanged.
            modriff_size = Reg.GetValue("modriff_size", modriff_size)
            subvideo_pause = Reg.GetValue("subvideo_pause", subvideo_pause)
            sensor_ignore = Reg.GetValue("sensor_ignore", sensor_ignore)
            Dim options_version As Integer = Reg.GetValue("options_version", 0)
            If options_version >= 1 Then
                ' The stored count is only tested for being above zero. The loop itself runs over
                ' the current sensor_template length, not the stored count.
                Dim sensor_display_count As Integer = Reg.GetValue("sensor_display_count", sensor_template.Length)
                If sensor_display_count > 0 Then
                    For di = 0 To sensor_template.Length - 1
                        ' Sensor keys are matched to templates by position. A template with no
                        ' stored key gets the default letter and palette colour.
                        Dim reg_sensor_display As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(key & "\sensor_display_" & di)
                        If Not reg_sensor_display Is Nothing Then
                            sensor_template(di).display_bar = reg_sensor_display.GetValue("display_bar", sensor_template(di).display_bar)

                            ' Defaults are applied when no marker subkey exists. The value checks
                            ' below then overwrite markerChar and markerColour from the stored
                            ' values, so those values decide the result.
                            Dim markerRegKey As Microsoft.Win32.RegistryKey = reg_sensor_display.OpenSubKey("marker")
                            If markerRegKey Is Nothing Then
                                sensor_template(di).markerChar = (sensor_template(di).label.Substring(0, 1))
                                sensor_template(di).markerColour = m_sSensorColour(di Mod m_sSensorColour.Length)
                            End If

                            ' GetValue with a default returns the default when the value is
                            ' missing, so this Nothing branch runs only when both the stored value
                            ' and the current markerChar are absent.
                            If reg_sensor_display.GetValue("marker", sensor_template(di).markerChar) Is Nothing Then
                                sensor_template(di).markerChar = (sensor_template(di).label.Substring(0, 1))
                            Else
                                sensor_template(di).markerChar = (reg_sensor_display.GetValue("marker", sensor_template(di).markerChar))
                            End If
                            If reg_sensor_display.GetValue("marker colour", sensor_template(di).markerColour) Is Nothing Then
                                sensor_template(di).markerColour = m_sSensorColour(di Mod m_sSensorColour.Length)
                            Else
                                ' CStr turns the stored registry object back into the colour
                                ' string held in the template.
                                sensor_template(di).markerColour = CStr(reg_sensor_display.GetValue("marker colour", sensor_template(di).markerColour))
                            End If
                            If markerRegKey IsNot Nothing Then markerRegKey.Close()
                            reg_sensor_display.Close()
                        Else
                            sensor_template(di).markerChar = (sensor_template(di).label.Substring(0, 1))
                            sensor_template(di).markerColour = m_sSensorColour(di Mod m_sSensorColour.Length)
                        End If
                    Next
                Else
                    sensor_template(di).markerChar = (sensor_template(di).label.Substring(0, 1))
                    sensor_template(di).markerColour = m_sSensorColour(di Mod m_sSensorColour.Length)
                End If
            End If
            ' As in options_save, exceptions are swallowed, so a corrupt entry stops loading at
            ' that point and keeps the values read so far.
            Reg.Close()
        Catch ex As Exception
        End Try
    End Sub 'options_load

    ''' <summary>
    ''' Persists first, then spreads display_bar to the clips already loaded. Clips loaded later are
    ''' not touched by this method.
    ''' </summary>
    Public Sub options_changed()
        options_save()
        For Each buspath As BusVideos In bus_clips
            For Each clip As VideoClip In buspath.clips
                ' sensor_template is indexed by each clip's sensor position, so a clip's sensors
                ' array must be no longer than sensor_template.
                For si As Integer = 0 To clip.sensors.Length - 1
                    clip.sensors(si).display_bar = sensor_template(si).display_bar
                Next
            Next
        Next
    End Sub 'options_changed

    Public Sub open_url(ByVal url As String)
        Dim Process1 As New Process
        ' With UseShellExecute, the URL or file path is opened by whatever handler the desktop has
        ' for it, not started as an executable.
        Process1.StartInfo = New ProcessStartInfo(url)
        Process1.StartInfo.UseShellExecute = True
        Process1.EnableRaisingEvents = False
        Try
            Process1.Start()
        Catch ex As System.ComponentModel.Win32Exception When Environment.OSVersion.Platform = PlatformID.Unix
            ' Mono's shell execute does not hand a URL on to the desktop; xdg-open does.
            Process.Start("xdg-open", """" & url & """").Dispose()
        End Try
        ' Process1 is disposed after the start attempt, including after the Unix fallback.
        Process1.Dispose()
    End Sub 'open_url


    Private Sub mnu_support_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_support.Click
        ' support_url is passed on unchanged. menu_help_Popup hides this item while the URL is
        ' empty.
        open_url(support_url)
    End Sub 'mnu_support_Click

    Private Sub mnu_readme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_readme.Click
        ' Path.Combine supplies the separator, so gsx_dir works with or without a trailing one
        ' here.
        open_url(System.IO.Path.Combine(gsx_dir, "readme.htm"))
    End Sub 'mnu_readme_Click

    Private Sub menu_help_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_help.Popup
        ' Len of Nothing is 0 in VB, so both a missing and an empty support URL hide the item. The
        ' readme item is hidden on every popup.
        mnu_support.Visible = Len(support_url) > 0
        mnu_readme.Visible = False
    End Sub 'menu_help_Popup

    '
    ' Clips
    '

    Public Sub clip_invalidate(ByVal clip As VideoClip)
        ' The clip argument is not used. Any change recomputes all time intervals and redraws the
        ' whole graph.
        calc_time_intervals()
        graph_draw()
    End Sub

    '
    ' Clip recent
    '

    Private Sub menu_mru_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The sender must be an MRUMenuItem, as built by m_mru.MakeSubMenu below. Its one stored
        ' path is opened as a single-file array.
        Dim mru_item As MRUMenuItem = sender
        file_open(New String() {mru_item.m_filepath})
    End Sub 'menu_mru_Click

    Private Sub menu_recent_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles menu_recent.Popup
        Try
            ' The recent list is rebuilt each time the menu opens, so it always reflects the
            ' current m_mru contents. Failures are reported and do not close the form.
            m_mru.MakeSubMenu(Me.menu_recent.MenuItems, AddressOf menu_mru_Click)
        Catch ex As Exception
            MsgBox("Error in menu_recent_Popup: " & ex.Message & "Stack: " & ex.StackTrace, MsgBoxStyle.Critical, "menu_recent_Popup")
        End Try
    End Sub 'menu_recent_Popup

    '
    ' Save clip
    '

    Sub clip()
        Dim sBusId As String = ""
        Dim c As VideoClip
        Dim clip_index As Integer = 0
        ' Playback is paused before anything else, even when the save is refused because another
        ' is running.
        m_player.SetPause(1)
        With prog
            ' While the progress form is busy, a second request only brings that form forward, so
            ' one clip save runs at a time.
            If .Busy Then
                .Show()
                .BringToFront()
                Exit Sub
            End If

            ' This placeholder is always replaced when a clip is found. When none is found the
            ' method exits before using it.
            Dim clip_date As String = "still"

            ' Exit Do, on the first clip of sel_busid whose span contains sel_t0, goes on with the
            ' save; both span ends are inclusive. With no such clip nothing is saved.
            Do
                For Each obj_bus_clips As BusVideos In bus_clips
                    If obj_bus_clips.busid = sel_busid Then
                        For Each c In obj_bus_clips.clips
                            If c.t0 <= sel_t0 And c.t1 >= sel_t0 Then
                                sBusId = c.busid
                                clip_date = c.clip_basename(GetSelectionDate())
                                Exit Do
                            End If
                        Next
                    End If
                Next
                Exit Sub
            Loop
            ' The camera of the current clip becomes the default for GatherCameras. With no
            ' current clip, camera 0 is used.
            Dim aClip As VideoClip = clip_current()
            If Not aClip Is Nothing Then clip_index = aClip.current_camera()

            ' A False result from GatherCameras ends the command before any file name is chosen or
            ' progress starts.
            If Not GatherCameras(clip_index) Then Exit Sub

            clip_date = clip_date & ".avi"
            If sel_mail Then
                ' For mailing, the clip goes to the temp folder, and each selected camera is named
                ' after the basename to suit its naming convention.
                clip_date = System.IO.Path.Combine(System.IO.Path.GetTempPath(), clip_date)
                For Each cam As Camera In sel_cameras
                    If cam.IsSelected Then
                        Select Case cam.GetNamingConvention()
                            Case Camera.NamingConvention.NUMERIC, Camera.NamingConvention.NUMERIC_LONG
                                ' Removes a leading one or two digit prefix and underscore: a
                                ' basename 03_abc becomes abc.
                                cam.SetName(System.Text.RegularExpressions.Regex.Replace(System.IO.Path.GetFileNameWithoutExtension(clip_date), "^[0-9]{1,2}_", ""))
                            Case Camera.NamingConvention.NUMERIC_SUFFIXED, Camera.NamingConvention.NUMERIC_SUFFIXED_LONG
                                ' Removes a trailing dash and two or more digits: abc-07 becomes
                                ' abc.
                                cam.SetName(System.Text.RegularExpressions.Regex.Replace(System.IO.Path.GetFileNameWithoutExtension(clip_date), "-[0-9]{2,}$", ""))
                            Case Else
                                cam.SetName(System.IO.Path.GetFileNameWithoutExtension(clip_date))
                        End Select
                        cam.SetPath(System.IO.Path.GetDirectoryName(clip_date))
                    End If
                Next
            Else
                ' A plain save proposes gsx_dir\clip\basename.avi. A False result from SaveAsEx
                ' ends the command with nothing started.
                clip_date = System.IO.Path.Combine(System.IO.Path.Combine(gsx_dir, "clip"), clip_date)
                If Not SaveAsEx(clip_date) Then Exit Sub
            End If

            ' The progress form is started before SaveClip, so its Busy flag guards against a
            ' second start while this save runs.
            .Show()
            .BringToFront()
            If sel_mail Then
                .Start("Mailing " & System.IO.Path.GetFileNameWithoutExtension(clip_date), "Saving clip")
            Else
                .Start("Save As Progress", "Saving clip")
            End If
            SaveClip()

        End With
    End Sub 'clip

    Private Sub menu_clip_save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_clip_save.Click
        sel_mail = False
        clip()
    End Sub 'menu_clip_save_Click

    Private Sub menu_clip_email_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_clip_email.Click
        sel_mail = True
        clip()
    End Sub 'menu_clip_email_Click

    '
    ' Save still
    '

    Private Sub menu_still_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_still.Click
        Dim still As String
        Dim c As VideoClip

        ' The still is taken from the current clip at its current time c.t. With no current clip
        ' the command does nothing.
        c = clip_current()
        If c Is Nothing Then Exit Sub

        m_player.SetPause(1)

        ' gsx_dir is joined here by plain concatenation, unlike the Path.Combine calls elsewhere,
        ' so the result depends on gsx_dir ending in a separator.
        still = gsx_dir & "still\" & c.clip_basename(c.t) & ".jpg"
        If Not SaveAs(still) Then Exit Sub

        Try
            ' The frame comes from the player's main video index, and any failure while extracting
            ' it is shown to the user.
            m_player.SaveStill(still, m_player.GetMainVideoIndex())
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("There was an error extracting image: " & ex.Message, "Error Extracting Image", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub 'menu_still_Click

    Private Sub menu_still_email_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_still_email.Click
        Dim fname, title_prefix, smessage, stitle, sfile As String
        Dim c As VideoClip

        c = clip_current()
        If c Is Nothing Then Exit Sub
        m_player.SetPause(1)

        fname = c.clip_basename(c.t) & ".jpg"
        title_prefix = readable.readable_datetime(c.t)
        ' The still is written to the temp folder and deleted after the mail is composed.
        sfile = System.IO.Path.GetTempPath() & fname

        Try
            ' Only a return of 0 from SaveStill leads to composing the mail and deleting the file.
            ' Any other value ends the command silently.
            If 0 = m_player.SaveStill(sfile, m_player.GetMainVideoIndex()) Then
                stitle = "Video image from " & title_prefix
                smessage = "Please see the attached image from the " & product_name & " video unit """ & c.busid & """ taken on " & title_prefix
                MapiCompose(stitle, smessage, sfile)
                ' The temp file is removed only after MapiCompose has returned.
                kill_catch(sfile)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("There was an error extracting image: " & ex.Message, "Error Extracting Image", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub 'menu_still_email_Click

    '
    ' Edit menu
    '

    Private Sub menu_edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_edit.Click

    End Sub 'menu_edit_Click

    Private Sub menu_main_edit_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_edit.Popup

    End Sub 'menu_main_edit_Popup

    Private Sub menu_file_save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_file_save.Click

    End Sub 'menu_file_save_Click

    Private Sub menu_file_save_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_file_save.Popup
        ' Both the Save and E-mail submenus share menu_sel_Popup to set up their items.
        menu_sel_Popup(sender, e)
    End Sub 'menu_file_save_Popup

    Private Sub menu_file_email_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_file_email.Popup
        menu_sel_Popup(sender, e)
    End Sub 'menu_file_email_Popup

    Private Sub menu_file_save_clip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_file_save_clip.Click
        ' The File menu entries reuse the clip and still handlers, so sel_mail is set the same way
        ' from either menu.
        menu_clip_save_Click(sender, e)
    End Sub 'menu_file_save_clip_Click

    Private Sub menu_file_email_clip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_file_email_clip.Click
        menu_clip_email_Click(sender, e)
    End Sub 'menu_file_email_clip_Click

    Private Sub menu_file_save_still_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_file_save_still.Click
        menu_still_Click(sender, e)
    End Sub 'menu_file_save_still_Click

    Private Sub menu_file_email_still_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_file_email_still.Click
        menu_still_email_Click(sender, e)
    End Sub 'menu_file_email_still_Click

    Private Sub menu_paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub 'menu_paste_Click

    '
    ' for post-decode video to jump to index and time and make visible browser
    '

    Private Sub play_index(ByVal index As Integer, ByVal time As Double)
        ' The caller's cursor is saved and restored around the jump, with a wait cursor shown
        ' meanwhile.
        Dim cursor As Windows.Forms.Cursor = Me.Cursor

        Me.Cursor = Cursors.WaitCursor

        ' The playlist index is changed only when it differs, so a jump within the current item
        ' just seeks.
        If index <> m_player.GetPlayListIndex() Then
            m_player.SetPlayListIndex(index)
        End If
        m_player.SetPlayTime(time)
        ' Both the file list and the graph scroll to the target, so the selection stays visible in
        ' each view.
        lstFiles.EnsureVisible(index)
        graph_EnsureVisible(index, time)

        Me.Cursor = cursor

    End Sub 'play_index

    '
    ' UI manipulation of the "filtered clip view" based on date selection
    '

    Private Sub menu_view_clip_filter_all_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menu_view_clip_filter_all.Click
        ' The choice is stored first so it survives a restart. The date filter is then cleared and
        ' the list is filtered with an empty date.
        lastView = ViewType.ALL
        SetLastViewKey(lastView)
        SetViewAll()
        m_sSelectedDate = ""
        FilterList("")
    End Sub

    Private Sub menu_view_clip_filter_by_date_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menu_view_clip_filter_by_date.Click
        lastView = ViewType.FILTER_DATE
        SetLastViewKey(lastView)
        ' The calendar control's date is applied before filtering, and FilterList then gets
        ' m_sSelectedDate.
        SetViewByDate()
        SetFileDateToControl()
        FilterList(m_sSelectedDate)
    End Sub

    ''' <summary>
    ''' The array is grown one slot per name, so the names of l follow those already cached; an
    ''' empty l leaves m_playList unchanged.
    ''' </summary>
    Public Sub CachePlayList(ByVal l() As String)
        Dim x As String = Nothing
        ' Appending starts after the names already cached, or at 0 when nothing is cached.
        Dim index As Integer = If(m_playList Is Nothing, 0, m_playList.Length)
        ' A failure, such as a Nothing array, is swallowed, and the names appended so far stay
        ' cached.
        Try
            For Each x In l
                ReDim Preserve m_playList(index)
                m_playList(index) = x
                index += 1
            Next
        Catch ex As Exception
        End Try
    End Sub 'CachePlayList

    Public Sub AddVideoDate(ByVal name() As String)
        Dim y As String = Nothing
        Dim z As String = Nothing
        ' New dates are appended after those already cached, so the list keeps growing across
        ' calls.
        Dim index As Integer = If(m_sVideoDates Is Nothing, 0, m_sVideoDates.Length)
        Dim exists As Boolean

        ' Static locals are built once per form instance and reused on later calls. This pattern
        ' takes the 8-digit date from names shaped like name_YYYYMMDD-hhmmss_a123n1.avi,
        ' case-insensitively.
        Static m_regex_filename_prefix_date As New System.Text.RegularExpressions.Regex("_(?<date>[0-9]{8})-[0-9]{6}_[a-z0-9]{1}[0-9]{3}n[0-9]{1}.*\.avi$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        ' The second pattern covers names shaped like name-YYYYMMDD-hhmmss-07.avi. It is tried
        ' only when the first fails.
        Static m_regex_denconimoderiff_filename_prefix_date As New System.Text.RegularExpressions.Regex("-(?<date>[0-9]{8})-[0-9]{6}-[0-9]{2}\.avi$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        For Each z In name
            Dim myMatch As Text.RegularExpressions.Match = m_regex_filename_prefix_date.Match(z)
            If Not myMatch.Success Then myMatch = m_regex_denconimoderiff_filename_prefix_date.Match(z)
            ' A file name that matches neither pattern adds no date.
            If (myMatch.Success) Then
                exists = False
                If m_sVideoDates Is Nothing Then
                    exists = False
                Else
                    ' Each new date is compared with every cached date, so each date is stored
                    ' once across all calls.
                    For Each y In m_sVideoDates
                        If (y.Equals(myMatch.Groups("date").Value)) Then
                            exists = True
                        End If
                    Next
                End If
                If (exists = False) Then
                    ReDim Preserve m_sVideoDates(index)
                    m_sVideoDates(index) = myMatch.Groups("date").Value
                    index += 1
                End If
            End If
        Next
    End Sub 'AddVideoDate

    Public Sub CreateBoldedDates(ByVal l() As String)
        Dim z As String = Nothing
        Dim n As String = "0"
        Dim o As String = "0"
        ' The same two name shapes as AddVideoDate, with year, month and day captured separately
        ' so a Date can be built.
        Static m_regex_filename_prefix_datetime As New System.Text.RegularExpressions.Regex("_(?<year>[0-9]{4})(?<month>[0-9]{2})(?<day>[0-9]{2})-[0-9]{6}_[a-z0-9]{1}[0-9]{3}n[0-9]{1}.*\.avi$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Static m_regex_denconimoderiff_filename_prefix_datetime As New System.Text.RegularExpressions.Regex("-(?<year>[0-9]{4})(?<month>[0-9]{2})(?<day>[0-9]{2})-[0-9]{6}-[0-9]{2}\.avi$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        For Each z In l
            Dim myMatch As Text.RegularExpressions.Match = m_regex_filename_prefix_datetime.Match(z)
            If Not myMatch.Success Then myMatch = m_regex_denconimoderiff_filename_prefix_datetime.Match(z)
            If (myMatch.Success) Then
                n = myMatch.Groups("year").Value & myMatch.Groups("month").Value & myMatch.Groups("day").Value
                ' Only a date equal to the one just before it in l is skipped. A date that comes
                ' back after another date is added to the calendar again.
                If o <> n Then
                    MonthCalendar.AddBoldedDate(New Date(Integer.Parse(myMatch.Groups("year").Value), Integer.Parse(myMatch.Groups("month").Value), Integer.Parse(myMatch.Groups("day").Value)))
                    ' UpdateBoldedDates is called after each added date, so the calendar repaints
                    ' once per new date.
                    MonthCalendar.UpdateBoldedDates()
                    o = n
                End If
            End If
        Next
    End Sub 'CreateBoldedDates

    Public Sub bus_clips_load_list(ByVal filenames() As String, Optional ByVal targetDate As String = "")
        Dim clips() As VideoClip = Nothing
        Dim loadedc As String
        Dim basebus As BusVideos
        Dim basec As VideoClip
        Dim i As Long = 0
        Dim files_loaded As Long = 0
        Dim seen As New Microsoft.VisualBasic.Collection
        Dim item As System.Windows.Forms.ListViewItem
        Dim d As Double
        Dim index As Integer

        ' These flags are reset before loading. VideoClip.load may change them when prompting
        ' about sensors.
        sensor_ignore_prompt_enabled = True
        sensor_ignore_prompt_revert = False

        If filenames Is Nothing Then Exit Sub

        For Each loadedc In filenames

            ' An empty targetDate loads every file. Otherwise only files for which CompareDates
            ' returns True are loaded.
            If targetDate = "" OrElse CompareDates(loadedc, targetDate) Then
                basec = New VideoClip(Me)
                ' The same seen collection is shared by every load in this call.
                If basec.load(loadedc, seen) Then
                    ReDim Preserve clips(i)
                    clips(i) = basec
                    i += 1
                    ' A zero or negative span is widened to one unit so the clip still covers
                    ' sel_t0 checks. The playlist rebuild below replaces t1 with the real
                    ' duration.
                    If basec.t1 <= basec.t0 Then basec.t1 = basec.t0 + 1
                End If
            End If
            files_loaded += 1
            ' The progress is the fraction of files handled, loaded or not: file 3 of 12 gives
            ' 0.25.
            prog.setprogress(files_loaded / filenames.Length, Nothing)
            ' Cancelling returns before grouping, so the clips loaded so far are dropped and
            ' bus_clips and the playlist stay as they were.
            If prog.Cancelled Then Exit Sub
        Next

        If sensor_ignore_prompt_revert Then
            ' When a load asked to revert, the sensor_ignore setting is flipped back once after
            ' all files are read.
            sensor_ignore = Not sensor_ignore
        End If

        If Not clips Is Nothing Then
            ' Sorting first means each bus's clips are added in videoclip_compare order.
            Array.Sort(clips, New videoclip_compare)
            For Each basec In clips
                ' Have we seen basec.busid before
                basebus = collection_exists(bus_clips, basec.busid)
                If basebus Is Nothing Then
                    basebus = New BusVideos
                    bus_clips.Add(basebus, basec.busid, vbNullString)
                End If
                basebus.busid = basec.busid
                ' Add to clips for given busid
                basebus.clips.Add(basec, vbNullString)

            Next
        End If

        ' The playlist and the clip list are cleared and rebuilt from every clip in bus_clips, not
        ' only the files loaded by this call.
        If Not m_player Is Nothing Then
            m_player.PlayListClear()
            ClearClipList()
            index = 0
            For Each basebus In bus_clips
                For Each basec In basebus.clips
                    ' For each clip the smi path, if any, and each non-empty video path are
                    ' appended, then an empty string. playlist_index counts clips, not appended
                    ' entries.
                    If Not basec.path_smi = "" Then m_player.PlayListAppend(basec.path_smi)
                    For i = 0 To basec.path_count() - 1
                        If Not basec.path(i) = "" Then m_player.PlayListAppend(basec.path(i))
                    Next i
                    m_player.PlayListAppend("")
                    basec.playlist_index = index
                    index += 1
                    ' The duration is asked for by that clip count, and t1 is reset to t0 plus the
                    ' duration the player reports.
                    d = m_player.GetPlayListIndexDuration(index - 1)
                    basec.t1 = basec.t0 + d

                    ' The columns are the local start time, bus id, readable duration, alarm
                    ' count, raw t0 and raw duration. Tag holds the playlist index used when the
                    ' row is chosen.
                    item = lstFiles.Items.Add(readable.readable_datetime(basec.timezone_offset(basec.t0)))
                    item.Tag = basec.playlist_index
                    item.SubItems.Add(basec.busid)
                    item.SubItems.Add(readable.readable_duration(basec.t1 - basec.t0))
                    item.SubItems.Add(CStr(basec.alarm_count))
                    item.SubItems.Add(CStr(basec.t0))
                    item.SubItems.Add(CStr(basec.t1 - basec.t0))
                Next basec
            Next basebus
        End If

    End Sub

End Class
