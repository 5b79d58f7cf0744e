' This partial form class runs the GPS map window, the deinterlace menu and clip extraction
' through the player control, and keeps a few view settings under the user's registry key. ShowGPS
' creates form_gps and asks GenerateHTML for a page. m_webPageState goes from Created, while a
' page is being built, to Ready in HTMLLoaded, which adds the overlays. GPSRefresh then either
' moves the vehicle on a ready map or tries to build the page. SaveClip drives a
' Prepare/Begin/Append/End/Commit sequence on the player, and the progress and completion events
' update prog and can mail the resulting files.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Partial Public Class main_form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The third argument takes several attachment paths joined with semicolons, as
    ''' SaveClipComplete builds it.
    ''' </summary>
    Private Declare Function MapiCompose Lib "smplmapi.dll" (ByVal subject As String, ByVal body As String, ByVal attach_paths As String) As Integer

    Public exe_path As String
    Public product_name As String = ""
    Friend WithEvents menu_view_di_off As System.Windows.Forms.MenuItem
    Friend WithEvents menu_view_di_forced As System.Windows.Forms.MenuItem
    Friend WithEvents menu_view_di_automatic As System.Windows.Forms.MenuItem
    Friend WithEvents menu_view_gps_mapping_show As System.Windows.Forms.MenuItem

    ' GPS Mapping
    Private Const HIDE_GPS_MAP As String = "Hide Map"
    Private Const SHOW_GPS_MAP As String = "Show Map"
    ''' <summary>
    ''' When both coordinates equal this value, GenerateHTML builds the "No GPS Data" page instead
    ''' of a map.
    ''' </summary>
    Private Const GPS_NULL As Double = 0.012345
    ''' <summary>
    ''' Zoom level passed to GenerateHTMLMap by both ShowGPS and GPSRefresh.
    ''' </summary>
    Private Const GPS_ZOOM As Integer = 11
    ''' <summary>
    ''' Created on demand by ShowGPS and set back to Nothing by CloseGPS; most map methods return
    ''' early while it is Nothing.
    ''' </summary>
    Private m_form_gps As form_gps
    ''' <summary>
    ''' GenerateHTML builds no page of either kind while this is False.
    ''' </summary>
    Private m_bCachedGPS As Boolean
    Public m_bShowVehicleLocator As Boolean
    Public m_bShowVehicleRoute As Boolean
    Public m_bShowVehicleMarkers As Boolean
    ''' <summary>
    ''' None after CloseGPS, Created while a page is being generated, and Ready once HTMLLoaded
    ''' runs; GenerateHTML waits while Created, and GPSRefresh sends positions only when Ready.
    ''' </summary>
    Public m_webPageState As PageStates

    Public Enum PageStates As Integer
        None = 0
        Created
        Ready
    End Enum

    ''' <summary>
    ''' If the key cannot be opened, the exception is swallowed and the function returns False. A
    ''' missing value converts from Nothing to False. SetValue stores the Boolean as the text "True"
    ''' or "False", which VB converts back.
    ''' </summary>
    Private Function GetVehicleRouteKey() As Boolean
        Dim keyApp As RegistryKey
        Dim subKey As String = Me.registry_key

        Try
            keyApp = Registry.CurrentUser.OpenSubKey(subKey, True)
            GetVehicleRouteKey = keyApp.GetValue("Display Vehicle Route")
            keyApp.Close()
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Saves the current route option; any failure to open or write the key is ignored.
    ''' </summary>
    Private Sub SetVehicleRouteKey()
        Dim keyApp As RegistryKey
        Dim subKey As String = Me.registry_key

        Try
            keyApp = Registry.CurrentUser.OpenSubKey(subKey, True)
            keyApp.SetValue("Display Vehicle Route", m_bShowVehicleRoute)
            keyApp.Close()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reads the marker option in the same way as GetVehicleRouteKey, so a missing key or value
    ''' gives False.
    ''' </summary>
    Private Function GetVehicleMarkersKey() As Boolean
        Dim keyApp As RegistryKey
        Dim subKey As String = Me.registry_key

        Try
            keyApp = Registry.CurrentUser.OpenSubKey(subKey, True)
            GetVehicleMarkersKey = keyApp.GetValue("Display Vehicle Markers")
            keyApp.Close()
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Saves the current marker option; errors are ignored.
    ''' </summary>
    Private Sub SetVehicleMarkersKey()
        Dim keyApp As RegistryKey
        Dim subKey As String = Me.registry_key

        Try
            keyApp = Registry.CurrentUser.OpenSubKey(subKey, True)
            keyApp.SetValue("Display Vehicle Markers", m_bShowVehicleMarkers)
            keyApp.Close()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Redraws markers only when the marker option is on; otherwise it does nothing.
    ''' </summary>
    Public Sub update_markers()
        If m_bShowVehicleMarkers Then
            AddMarkers()
        End If
    End Sub
    ''' <summary>
    ''' The map is centred on the middle of the GPS bounding box: latitudes 45.0 to 46.0 give 45.5.
    ''' With no clips, no page is requested, but the window is still shown.
    ''' </summary>
    Private Sub ShowGPS()
        If (m_form_gps Is Nothing) Then
            m_form_gps = New form_gps(Me, exe_path)
        End If

        If (bus_clips_total() > 0) Then
            Dim latitude As Double = (m_dGpsMinLat + m_dGpsMaxLat) / 2.0
            Dim longitude As Double = (m_dGpsMinLon + m_dGpsMaxLon) / 2.0

            GenerateHTML(latitude, longitude, GPS_ZOOM)
        End If

        m_form_gps.Show()
    End Sub
    ''' <summary>
    ''' The guards let a page be built only when the window exists, GPS is cached, no page is
    ''' loading, and the current ready page is neither a map nor the no-service page. State is set
    ''' to Created before generating, so later calls wait until HTMLLoaded marks it Ready.
    ''' </summary>
    Private Sub GenerateHTML(ByVal latitude As Double, ByVal longitude As Double, ByVal zoom As Integer)
        If (m_form_gps Is Nothing) Then
            Exit Sub
        End If
        If (m_bCachedGPS = False) Then
            Exit Sub
        End If

        If (m_webPageState = PageStates.Created) Then
            Exit Sub
        End If
        If ((m_webPageState = PageStates.Ready) And m_form_gps.IsMap()) Then
            Exit Sub
        End If
        If ((m_webPageState = PageStates.Ready) And m_form_gps.IsNoService()) Then
            Exit Sub
        End If

        ' The Static flag keeps its value across calls and blocks a nested call while a page is
        ' generated. The catch swallows errors, so the flag is always cleared afterwards.
        Static running As Boolean = False
        If running Then
            Exit Sub
        End If
        running = True

        Try
            If (latitude = GPS_NULL And longitude = GPS_NULL) Then
                If (m_form_gps.IsNoData() = False) Then
                    m_webPageState = PageStates.Created
                    m_form_gps.GenerateHTMLNoData("No GPS Data")
                End If
            Else
                If (m_form_gps.IsMap() = False) Then
                    m_webPageState = PageStates.Created
                    m_form_gps.GenerateHTMLMap("GPS Map", latitude, longitude, zoom)
                End If
            End If
        Catch ex As Exception
        End Try

        running = False
    End Sub
    ''' <summary>
    ''' Hiding keeps the form and its page, so showing it again does not rebuild the map.
    ''' </summary>
    Private Sub HideGPS()
        If (m_form_gps IsNot Nothing) Then
            m_form_gps.Hide()
        End If
    End Sub
    ''' <summary>
    ''' Resetting the state to None lets the next ShowGPS build a fresh page in a new window.
    ''' </summary>
    Private Sub CloseGPS()
        If (m_form_gps IsNot Nothing) Then
            m_form_gps.Close()
            m_form_gps = Nothing
            m_webPageState = PageStates.None
        End If
    End Sub
    ''' <summary>
    ''' Runs on the menu's Popup, so the item's text matches the window's visibility each time the
    ''' menu opens. Before the window exists, the text is left unchanged.
    ''' </summary>
    Private Sub menu_view_gps_mapping_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_view_gps_mapping.Popup
        If (m_form_gps IsNot Nothing) Then
            If (m_form_gps.Visible) Then
                menu_view_gps_mapping_show.Text = HIDE_GPS_MAP
            Else
                menu_view_gps_mapping_show.Text = SHOW_GPS_MAP
            End If
        End If
    End Sub
    ''' <summary>
    ''' &amp;H1C is WM_ACTIVATEAPP. A nonzero WParam means the application is being activated, so
    ''' the map window is raised with it. The base handler runs first.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        MyBase.WndProc(m)

        If m.Msg = &H1C Then
            If Not IntPtr.Zero.Equals(m.WParam) Then
                If Not (m_form_gps Is Nothing) Then
                    m_form_gps.BringToFront()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each of the three deinterlace handlers checks exactly one item, applies the filter to the
    ''' player and then saves it.
    ''' </summary>
    Private Sub menu_view_di_off_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_view_di_off.Click
        menu_view_di_off.Checked = True
        menu_view_di_forced.Checked = False
        menu_view_di_automatic.Checked = False
        m_player.SetDeinterlaceFilter(DeinterlaceFilters.nDeinterlaceFilterOff)
        SetDeinterlaceFilter(DeinterlaceFilters.nDeinterlaceFilterOff)
    End Sub

    Private Sub menu_view_di_forced_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_view_di_forced.Click
        menu_view_di_off.Checked = False
        menu_view_di_forced.Checked = True
        menu_view_di_automatic.Checked = False
        m_player.SetDeinterlaceFilter(DeinterlaceFilters.nDeinterlaceFilterForced)
        SetDeinterlaceFilter(DeinterlaceFilters.nDeinterlaceFilterForced)
    End Sub

    Private Sub menu_view_di_automatic_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_view_di_automatic.Click
        menu_view_di_off.Checked = False
        menu_view_di_forced.Checked = False
        menu_view_di_automatic.Checked = True
        m_player.SetDeinterlaceFilter(DeinterlaceFilters.nDeinterlaceFilterAuto)
        SetDeinterlaceFilter(DeinterlaceFilters.nDeinterlaceFilterAuto)
    End Sub

    ''' <summary>
    ''' The key is opened read-only. If it cannot be opened, the function falls back to the Off
    ''' filter.
    ''' </summary>
    Private Function GetDeinterlaceFilter() As Integer
        Try
            Dim keyApp As RegistryKey

            keyApp = Registry.CurrentUser.OpenSubKey(Me.registry_key(), False)
            GetDeinterlaceFilter = keyApp.GetValue("Deinterlace Filter")
            keyApp.Close()
        Catch ex As Exception
            GetDeinterlaceFilter = DeinterlaceFilters.nDeinterlaceFilterOff
        End Try
    End Function
    ''' <summary>
    ''' Opens the key writable and stores the filter as an integer; failures are ignored.
    ''' </summary>
    Private Sub SetDeinterlaceFilter(ByVal nFilter As Integer)
        Try
            Dim keyApp As RegistryKey

            keyApp = Registry.CurrentUser.OpenSubKey(Me.registry_key(), True)
            keyApp.SetValue("Deinterlace Filter", nFilter)
            keyApp.Close()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' For each selected camera, the segments of clips on the selected unit that overlap the
    ''' selection [sel_t0, sel_t1] are appended in order. An exception stops all remaining cameras,
    ''' skips SaveClipCommit and shows the message and stack trace.
    ''' </summary>
    Private Sub SaveClip()

        Try
            m_player.SaveClipPrepare()

            For Each cam As Camera In Me.sel_cameras
                If cam.IsSelected Then
                    ' Called on the database path before any clip_db call writes to it for this
                    ' camera.
                    main_functions.kill_catch(cam.GetDBPath)

                    Dim tlast As Double = 0.0
                    m_player.SaveClipBegin(cam.GetVideoPath)

                    For Each busvideo As BusVideos In Me.bus_clips
                        For Each clip As VideoClip In busvideo.clips
                            ' Example: selection 120–200 and clip 100–150 give t0 = 120 and t1 =
                            ' 150. The segment starts 20 s into the clip file and lasts 30 s.
                            If (Me.sel_busid = clip.busid) And Not (clip.t0 > Me.sel_t1 Or clip.t1 < Me.sel_t0) Then
                                Dim t0 As Double = IIf(Me.sel_t0 > clip.t0, Me.sel_t0, clip.t0)
                                Dim t1 As Double = IIf(Me.sel_t1 < clip.t1, Me.sel_t1, clip.t1)
                                ' Overlaps shorter than one second are skipped, and tlast is left
                                ' unchanged.
                                If (t1 - t0) < 1.0 Then
                                    Continue For
                                End If

                                Dim dt As Double = 0.0
                                ' A gap between segments is filled with a "blank" part: if the
                                ' last segment ended at 150 and the next starts at 180, a 30 s
                                ' blank is appended. tlast = 0 marks the first segment, so there
                                ' is no leading blank.
                                If (tlast <> 0.0) And (t0 > tlast) Then
                                    dt = t0 - tlast
                                    m_player.SaveClipAppend("blank", 0, CInt(dt))
                                End If
                                tlast = t1
                                m_player.SaveClipAppend(clip.path(cam.GetIndex), CInt(t0 - clip.t0), CInt(t1 - t0))

                                clip.clip_db(cam.GetDBPath, t0, t1)
                            End If
                        Next
                    Next
                    m_player.SaveClipEnd()
                End If
            Next
            m_player.SaveClipCommit()
        Catch ex As Exception
            MsgBox("There was an error extracting clip: " + ex.Message + vbCrLf + ex.StackTrace, MsgBoxStyle.Information, "Error extracting clip")
        End Try
    End Sub
    ''' <summary>
    ''' Reports the fraction done: part 25 of total 100 gives 0.25.
    ''' </summary>
    Private Sub SaveClipProgress(ByVal sender As Object, ByVal evnt As AxGLPlayerCtlLib.Events_SaveClipProgressEvent) Handles m_player.SaveClipProgress
        Dim dproc As Double
        Try
            dproc = evnt.part
            Dim dmax As Double = evnt.total
            prog.setprogress(dproc / dmax, Nothing)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' prog is closed first. Mail is composed only when mailing was selected and the result is 0.
    ''' Each selected camera's video, subtitle and database files go in one message and are passed
    ''' to kill_catch after MapiCompose returns. Without mailing, the files are left in place.
    ''' </summary>
    Private Sub SaveClipComplete(ByVal sender As Object, ByVal evnt As AxGLPlayerCtlLib.Events_SaveClipCompleteEvent) Handles m_player.SaveClipComplete
        Try
            Dim result As Integer = evnt.result

            prog.Done()
            If sel_mail And (0 = result) Then
                For Each cam As Camera In Me.sel_cameras

                    If (cam.IsSelected) Then
                        Dim path_avi As String = cam.GetVideoPath
                        Dim path_smi As String = cam.GetSMIPath
                        Dim path_db As String = cam.GetDBPath

                        Dim dstring As String = readable.readable_datetime(GetSelectionDate())
                        If (0 = result) Then
                            Dim subject As String = "Video clip from " + dstring + " attached"
                            Dim body As String = "Please see the " + product_name + " video clip taken from unit """ + sel_busid + """ on " + dstring
                            Dim attach_paths As String = path_avi + ";" + path_smi + ";" + path_db
                            MapiCompose(subject, body, attach_paths)
                        End If

                        main_functions.kill_catch(path_avi)
                        main_functions.kill_catch(path_db)
                        main_functions.kill_catch(path_smi)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the player's ExtractTo returns 0; exceptions give False.
    ''' </summary>
    Public Function ExtractTo(ByRef aviPath As String, ByRef dbPath As String) As Boolean
        ExtractTo = False
        Try
            ExtractTo = (0 = m_player.ExtractTo(aviPath, dbPath))
        Catch ex As Exception
            ExtractTo = False
        End Try
    End Function
    ''' <summary>
    ''' Overlays are added only when the loaded page is a map. The state becomes Ready in every
    ''' case, which lets GenerateHTML and GPSRefresh act again.
    ''' </summary>
    Public Sub HTMLLoaded()
        If (m_form_gps.IsMap()) Then
            If m_bShowVehicleLocator Then
                m_form_gps.ShowVehicleLocation()
            End If
            If m_bShowVehicleRoute Then
                AddRoutes()
            End If
            If m_bShowVehicleMarkers Then
                AddMarkers()
            End If
        End If
        Me.m_webPageState = PageStates.Ready
    End Sub

    Public Structure time_interval
        Dim t0 As Double
        Dim t1 As Double
        Dim x0 As Long
        Dim x1 As Long
    End Structure

    ''' <summary>
    ''' Without a map page, a visible window tries to build one centred on this fix; GenerateHTML's
    ''' guards decide whether that happens.
    ''' </summary>
    Private Sub GPSRefresh(ByVal sender As Object, ByVal evnt As AxGLPlayerCtlLib.Events_GPSRefreshEvent) Handles m_player.GPSRefresh
        If (m_form_gps Is Nothing) Then
            Exit Sub
        End If

        ' Truncate rounds toward zero, so -73.15 gives -73. This is why the fraction below is
        ' taken from absolute values.
        Dim degreesLat As Double = Math.Truncate(evnt.lat)
        Dim degreesLon As Double = Math.Truncate(evnt.lon)
        ' Raw fixes arrive as whole degrees plus minutes/100, e.g. 45.3000 = 45°30'. The fraction
        ' ×100 /60 turns the minutes into decimal degrees, so 45.3000 becomes 45.5 and -73.1500
        ' becomes -73.25. The sign of the fix keeps west and south negative, also within a degree
        ' of 0.
        Dim latitude As Double = Math.Round(degreesLat + Math.Sign(evnt.lat) * 100 * (Math.Abs(evnt.lat) - Math.Abs(degreesLat)) / 60, 6)
        Dim longitude As Double = Math.Round(degreesLon + Math.Sign(evnt.lon) * 100 * (Math.Abs(evnt.lon) - Math.Abs(degreesLon)) / 60, 6)

        If (m_form_gps.IsMap()) Then
            If (Me.m_webPageState = PageStates.Ready) Then
                m_form_gps.UpdateVehicleLocation(latitude, longitude)
            End If
        Else
            If (m_form_gps.Visible) Then
                GenerateHTML(latitude, longitude, GPS_ZOOM)
            End If
        End If
    End Sub
End Class
