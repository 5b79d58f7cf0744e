' Loads video clips, configuration files and product settings into the main form, and builds the
' sensor and GPS data derived from the loaded clips. file_open sends each path to directory
' loading, clip collection or config editing, then runs the clip-loading steps in order; after
' each step it checks the shared prog object and calls Reset(False) if the user cancelled.
' product_label reads the product ini file and fills product_flags and sensor_template, which
' product_flag, product_matches and file_open consult later. sensor_load, gps_load and the route
' and marker helpers all walk the same bus_clips collection clip by clip. gps_load sets
' m_bCachedGPS when it finishes and ClearGPS resets it.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

Partial Public Class main_form
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Each path is handled by at most one branch: a directory, an .avi file, a .gsxcfg file, or a
	''' file inside a tree that has a "video" folder. The .avi files are collected and loaded
	''' together after the loop, so loading happens once for all of them.
	''' </summary>
	Sub file_open(ByVal paths() As String)
		Dim sFilename As String = ""
		Dim afiles(-1) As String
		Dim fcount As Integer = 0
        Dim allowReset As Boolean = False
        Dim sLongName As String

		For Each sPath As String In paths

			sFilename = sPath

            ' GetLongPathName turns short 8.3 names into long names, writing into a 4096-character
            ' buffer of nulls. If it returns 0 (failure), the path is left as given.
            sLongName = New String(Chr(0), 4096)
            If GetLongPathName(sFilename, sLongName, Len(sLongName)) > 0 Then
                libc.ctrim(sLongName)
                If Len(sLongName) > 0 Then sFilename = sLongName
            End If

            ' Despite its name, bDirectory means "this path has been handled", so each later
            ' branch skips the path.
            Dim bDirectory As Boolean = False

            If Not bDirectory AndAlso Directory.Exists(sFilename) Then
                dir_open(sFilename)
                If prog.Cancelled Then Reset(False) : Exit Sub
                bDirectory = True
            End If

            ' An .avi file is only collected here. allowReset makes the current view clear once,
            ' before the whole batch is loaded.
            If Not bDirectory And System.Text.RegularExpressions.Regex.Match(sFilename, "\.avi$", RegexOptions.IgnoreCase).Success Then
                Debug.Assert(File.Exists(sFilename))
                ReDim Preserve afiles(fcount)
                afiles(fcount) = sFilename
                fcount += 1
                bDirectory = True
                allowReset = True
            End If

            ' Config files are opened for editing unless the product flags include video-oem; with
            ' that flag, a .gsxcfg path falls through to the parent-folder search below.
            If Not (product_matches("video-oem") Or bDirectory) And System.Text.RegularExpressions.Regex.Match(sFilename, "\.gsxcfg$", RegexOptions.IgnoreCase).Success Then
                config_edit(sFilename)
                bDirectory = True
            End If

            ' Climbs up the parent folders until one contains a "video" subfolder, and opens that
            ' folder. For C:\d\bus\video\x.dat it tests C:\d\bus\video, then C:\d\bus, which has
            ' \video and is opened. The search stops when no separator is left past position 0.
            If Not bDirectory Then
                Dim sVideoDir As String = sFilename
                Do
                    Dim nIndexOfSlash As Integer = sVideoDir.LastIndexOf(Path.DirectorySeparatorChar)
                    If nIndexOfSlash <= 0 Then
                        Exit Do
                    End If
                    sVideoDir = sVideoDir.Substring(0, nIndexOfSlash)
                    If Directory.Exists(sVideoDir + "\video") Then
                        dir_open(sVideoDir)
                        If prog.Cancelled Then Reset(False) : Exit Sub
                        Exit Do
                    End If
                Loop
            End If
		Next

		If allowReset Then
            Reset(False)
        End If

        If fcount > 0 Then
            ' Sorting the paths as strings fixes the order used by the playlist, the date list and
            ' the clip loader.
            Array.Sort(afiles)
            CachePlayList(afiles)
            AddVideoDate(afiles)
            CreateBoldedDates(afiles)
            Dim sDate As String = ""
            ' In view mode 1 (by date), loading starts at the first date in m_sVideoDates, if any;
            ' otherwise sDate stays empty.
            If lastView = 1 AndAlso Not m_sVideoDates Is Nothing Then sDate = m_sVideoDates(0)
            prog.Start("Loading Files", "Reading video clips")
            bus_clips_load_list(afiles, sDate)
            If prog.Cancelled Then Reset(False) : Exit Sub
            bus_clips_loaded()
            If prog.Cancelled Then Reset(False) : Exit Sub
            prog.Done()
            Me.play()
            If lastView = 1 Then SetFileDateToControl()
        End If

        If prog.Cancelled Then
            Reset(False)
        Else
            If bus_clips_total() > 0 Then
                If Not m_form_gps Is Nothing AndAlso m_form_gps.Visible Then
                    ' Centres the visible map on the midpoint of the GPS bounding box; for
                    ' example, latitudes 10 and 20 give 15.
                    Dim dGpsLat As Double = (m_dGpsMinLat + m_dGpsMaxLat) / 2.0
                    Dim dGpsLong As Double = (m_dGpsMinLon + m_dGpsMaxLon) / 2.0
                    GenerateHTML(dGpsLat, dGpsLong, GPS_ZOOM)
                End If
            End If
            ' Only the last path processed in the loop goes into the MRU list.
            m_mru.AddPath(sFilename)
            m_mru.Save()
        End If

	End Sub

	''' <summary>
	''' flags is a comma-separated list of regexes; a leading "!" negates one. Any negated flag that
	''' matches returns False at once. Otherwise the result is True if there are no positive flags,
	''' or if at least one positive flag matches. For example, "a, !b" is True when product_flags
	''' matches a and not b. Null or empty means no restriction.
	''' </summary>
	Function product_matches(ByVal flags As String) As Boolean
		Dim matched As Boolean = False
		Dim hasPositive As Boolean = False
		Dim flag As String

		If flags Is Nothing Then
			Return True
		ElseIf flags = "" Then
			Return True
		Else
			For Each flag In flags.Split(","c)
				flag = flag.Trim()
				If Mid(flag, 1, 1) = "!" Then
					flag = Mid(flag, 2)
					If product_flag(flag) Then Return False
				Else
					hasPositive = True
					If product_flag(flag) Then matched = True
				End If
			Next
			Return IIf(hasPositive, matched, True)
		End If
	End Function

	Function product_flag(ByVal reg As String) As Boolean
		' This is a regex search, not an exact compare, so a flag matches anywhere inside
		' product_flags.
		Return System.Text.RegularExpressions.Regex.Match(product_flags, reg, RegexOptions.IgnoreCase).Success
	End Function

	Sub product_label()
		Dim exe As String = System.Reflection.Assembly.GetExecutingAssembly.Location

		' The ini file is read from the folder of the running assembly, and each value keeps its
		' current setting when the key is absent.
		exe_path = Path.GetDirectoryName(exe)
		Dim iniFile As String
		iniFile = Path.Combine(exe_path, "gkproduct.ini")
		product = libc.GetIni("product", "productname", product, iniFile)
		product_short = libc.GetIni("product", "short", product_short, iniFile)
		product_my = libc.GetIni("product", "my", product_my, iniFile)
        product_flags = libc.GetIni("product", "flags", product_flags, iniFile)
		' Adds "product-<name>" and "product-<short>" entries, so product_matches can also test
		' for the product itself.
		product_flags &= ", product-" & product & ", product-" & product_short

		product_name = libc.GetIni("product", "name", product_name, iniFile)
		product_company = libc.GetIni("product", "company", product_company, iniFile)
        support_url = libc.GetIni("product", "support_url", support_url, iniFile)
		icon_path = Path.Combine(exe_path, product_short & ".ico")

        Try
            ' Writes the product name as the shell's display name for this exe under MUICache,
            ' trying the newer key first and then the older ShellNoRoam key. Registry errors are
            ' ignored.
            Dim regkey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Classes\Local Settings\Software\Microsoft\Windows\Shell\MUICache", True)
            If regkey Is Nothing Then
                regkey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\ShellNoRoam\MUICache", True)
            End If

            If Not regkey Is Nothing Then
                regkey.SetValue(exe, product_name)
                regkey.Close()
            End If
        Catch ex As Exception
        End Try

		Me.Text = product_name
		Try
			Me.Icon = New System.Drawing.Icon(icon_path)
			'the form icon
		Catch ex As Exception
		End Try

		' Sized for 101 entries, filled from index 0, then trimmed at the end. The last entry in
		' each branch does not increment sti, so sti ends as the last used index.
		ReDim sensor_template(100)
		Dim sti As Integer = 0
		' sensor-1to5 is tested before sensor-1to8, so a product whose flags match both gets the
		' five-sensor layout.
		If product_flag("sensor-1to5") Then
			sensor_template(sti).name = ZALRETO_SENSOR_ALARM
			sensor_template(sti).label = "ALARM"
			sensor_template(sti).icon = 3
			sensor_template(sti).display_bar = -1
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_WAKE
			sensor_template(sti).label = "WAKE"
			sensor_template(sti).icon = 21
			sensor_template(sti).display_bar = -1
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_TIMER
			sensor_template(sti).label = "TIMER"
			sensor_template(sti).icon = 18
			sensor_template(sti).display_bar = -1
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_EXPIRED
			sensor_template(sti).label = "XPRD"
			sensor_template(sti).icon = 20
			sensor_template(sti).display_bar = -1
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_ENABLED
			sensor_template(sti).label = "ENBLD"
			sensor_template(sti).icon = 19
			sensor_template(sti).display_bar = -1
		ElseIf product_flag("sensor-1to8") Then
			sensor_template(sti).name = ZALRETO_SENSOR_AL1
			sensor_template(sti).label = "AL1"
			sensor_template(sti).icon = 9
			sensor_template(sti).display_bar = -1
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_AL2
			sensor_template(sti).label = "AL2"
			sensor_template(sti).icon = 10
			sensor_template(sti).display_bar = -1
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_AL3
			sensor_template(sti).label = "AL3"
			sensor_template(sti).icon = 11
			sensor_template(sti).display_bar = -1
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_AL4
			sensor_template(sti).label = "AL4"
			sensor_template(sti).icon = 12
			sensor_template(sti).display_bar = -1
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_AL5
			sensor_template(sti).label = "AL5"
			sensor_template(sti).icon = 13
			sensor_template(sti).display_bar = -1
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_AL6
			sensor_template(sti).label = "AL6"
			sensor_template(sti).icon = 14
			sensor_template(sti).display_bar = -1
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_AL7
			sensor_template(sti).label = "AL7"
			sensor_template(sti).icon = 15
			sensor_template(sti).display_bar = -1
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_AL8
			sensor_template(sti).label = "AL8"
			sensor_template(sti).icon = 16
			sensor_template(sti).display_bar = -1
		Else
			sensor_template(sti).name = ZALRETO_SENSOR_ALARM
			sensor_template(sti).label = "ALM"
            sensor_template(sti).display_bar = -1
			sensor_template(sti).icon = 3
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_STOP
			sensor_template(sti).label = "STP"
			sensor_template(sti).icon = 1
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_WARN
			sensor_template(sti).label = "WRN"
			sensor_template(sti).icon = 4
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_BRAKE
			sensor_template(sti).label = "BRK"
			sensor_template(sti).icon = 2
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_1EX
			sensor_template(sti).label = "1EX"
			sensor_template(sti).icon = 5
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_2EX
			sensor_template(sti).label = "2EX"
			sensor_template(sti).icon = 6
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_3EX
			sensor_template(sti).label = "3EX"
			sensor_template(sti).icon = 7
			sti += 1

			sensor_template(sti).name = ZALRETO_SENSOR_IGNITION
			sensor_template(sti).label = "IGN"
			sensor_template(sti).icon = 8
		End If

		' Keeps indexes 0 through sti: 5 entries for sensor-1to5, and 8 for sensor-1to8 or the
		' default set.
		ReDim Preserve sensor_template(sti)
    End Sub
	''' <summary>
	''' Holds LabelValue pairs of bus id to time-zone offset; timezone_guess searches it linearly.
	''' </summary>
	Private m_timezone_guess As Collection


	''' <summary>
	''' With set_tz non-zero, stores or replaces the offset for busid and returns 0. With set_tz
	''' zero, returns the stored offset, or 0 when busid is unknown. A zero offset therefore cannot
	''' be stored, and reads as "unknown". m_timezone_guess must already exist.
	''' </summary>
	Function timezone_guess(ByVal busid As String, Optional ByVal set_tz As Long = 0) As Long
		Dim idx As Long = 0
		Dim lv As LabelValue = Nothing
        Dim t As Long = 0

        ' Searches from the newest entry down; Collection is 1-based, hence idx + 1.
        idx = m_timezone_guess.Count - 1
        While idx >= 0
            lv = m_timezone_guess.Item(idx + 1)
            If lv.Label = busid Then
                Exit While
            End If
            idx -= 1
        End While

        If set_tz <> 0 Then
            If idx < 0 Then
                lv = New LabelValue(busid, set_tz)
                m_timezone_guess.Add(lv)
            End If
            lv.Value = set_tz
        ElseIf idx >= 0 Then
            t = lv.Value
        End If
        Return t
    End Function

    Private Sub main_form_Load()
        MonthCalendar.RemoveAllBoldedDates()
        MonthCalendar.UpdateBoldedDates()

        ' View 0 shows all clips and view 1 shows clips by date; other values leave the view
        ' unchanged.
        lastView = GetLastViewKey()
        MonthCalendar.MaxSelectionCount = 1
        MonthCalendar.ScrollChange = 1
        If lastView = 0 Then
            SetViewAll()
        ElseIf lastView = 1 Then
            SetViewByDate()
        End If

        m_bShowVehicleLocator = GetVehicleLocatorKey()
        If m_bShowVehicleLocator Then
            menu_view_vehicle_locator.Text = HIDE_VEHICLE_LOCATOR
        Else
            menu_view_vehicle_locator.Text = SHOW_VEHICLE_LOCATOR
        End If

        m_bShowVehicleRoute = GetVehicleRouteKey()
        If m_bShowVehicleRoute Then
            menu_view_vehicle_route.Text = HIDE_VEHICLE_ROUTE
        Else
            menu_view_vehicle_route.Text = SHOW_VEHICLE_ROUTE
        End If

        m_bShowVehicleMarkers = GetVehicleMarkersKey()
        If m_bShowVehicleMarkers Then
            menu_view_vehicle_markers.Text = HIDE_VEHICLE_MARKERS
        Else
            menu_view_vehicle_markers.Text = SHOW_VEHICLE_MARKERS
        End If

        Dim sBusID As String
        If product_flag("sensor-bus") Then
            sBusID = "ID"
        Else
            sBusID = "ID"
        End If

        prog = New Progress(Me)
        Dim listWidth As Long = lstFiles.Size.Width
        lstFiles.View = View.Details
        ' Column widths are fractions of the file list's width at load time.
        lstFiles.Columns.Add("Clip Date", CInt(listWidth * 0.65), HorizontalAlignment.Left)
        lstFiles.Columns.Add(sBusID, CInt(listWidth * 0.35), HorizontalAlignment.Left)
        lstFiles.Columns.Add("Duration", CInt(listWidth * 0.3), HorizontalAlignment.Left)
        lstFiles.Columns.Add("Alarms", CInt(listWidth * 0.2), HorizontalAlignment.Left)

        listWidth = lstConfig.Width
        lstConfig.SmallImageList = imgSensor
        lstConfig.Columns.Add("Configuration", CInt(listWidth), HorizontalAlignment.Left)

        listWidth = lstFiles.Size.Width
        lstSensor.SmallImageList = imgSensor
        lstSensor.Columns.Add("Sensor", CInt(listWidth * 0.3), HorizontalAlignment.Left)
        lstSensor.Columns.Add("Date", CInt(listWidth * 0.6), HorizontalAlignment.Left)
        lstSensor.Columns.Add(sBusID, CInt(listWidth * 0.3), HorizontalAlignment.Left)

        options_load()

        m_mru.SetKey(registry_key() & "\mru")

        menu_view_di_off.Checked = False
        menu_view_di_forced.Checked = False
        menu_view_di_automatic.Checked = False
        ' 0 checks "off", 1 "forced" and 255 "automatic"; any other value checks no menu item but
        ' is still passed to the player.
        Dim di_filter As Integer = GetDeinterlaceFilter()
        Select Case di_filter
            Case 0
                menu_view_di_off.Checked = True
            Case 1
                menu_view_di_forced.Checked = True
            Case 255
                menu_view_di_automatic.Checked = True
        End Select
        m_player.SetDeinterlaceFilter(di_filter)
    End Sub

    Private m_bHasBeenActivated As Boolean

    ''' <summary>
    ''' Handles both Activated and Shown, but opens files only on the first call, guarded by
    ''' m_bHasBeenActivated.
    ''' </summary>
    Private Sub main_form_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Shown
        BringToFront()
        If Not m_bHasBeenActivated Then
            Dim args() As String
            m_bHasBeenActivated = True
            args = System.Environment.GetCommandLineArgs()
            If args.Length > 1 Then
                ' Removes the exe path at index 0 by shifting left and shrinking; for example,
                ' {app.exe, a.avi} becomes {a.avi}. With no arguments, the current directory is
                ' opened instead.
                Array.Copy(args, 1, args, 0, args.Length - 1)
                ReDim Preserve args(args.Length - 2)
            Else
                ReDim args(0)
                args(0) = My.Computer.FileSystem.CurrentDirectory
            End If
            file_open(args)
        End If
    End Sub

	''' <summary>
	''' Maps the visible column to the field index compare_cols sorts on; for example, visible
	''' column 0 (clip date) sorts on field 4.
	''' </summary>
	Private Sub lstFiles_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstFiles.ColumnClick
		Dim col As Integer = e.Column
		Select Case e.Column
			Case 0'clip.displaycreate
				col = 4
			Case 1'config
				col = 1
			Case 2'duration
				col = 5
			Case 3'alarms
				col = 3
		End Select

		Dim c_cols As compare_cols = lstFiles.ListViewItemSorter

        ' The first click installs an ascending sorter, and setting ListViewItemSorter sorts the
        ' list. Clicking a new column keeps the current direction; clicking the same column again
        ' reverses it.
        If c_cols Is Nothing Then
			lstFiles.ListViewItemSorter = New compare_cols(col, True)
		ElseIf c_cols.m_col <> col Then
			c_cols.m_col = col
			lstFiles.Sort()
		Else
			c_cols.m_asc = Not c_cols.m_asc
			lstFiles.Sort()
		End If
	End Sub


    ''' <summary>
    ''' Adds one item per .gsxcfg file in folder d, shown without its extension, with the full path
    ''' in Tag and image 0. Any error, such as a missing folder, stops the listing silently.
    ''' </summary>
    Sub config_load(ByVal d As String, ByVal lst As ListView)
        Dim sFilename As String
        Try
            Dim info As System.IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(d)
            For Each cfgFile As System.IO.FileInfo In info.GetFiles("*.gsxcfg")
                sFilename = cfgFile.Name
                Dim lvi As ListViewItem = lst.Items.Add(sFilename.Substring(0, sFilename.LastIndexOf(".")), 0)
                lvi.Tag = cfgFile.FullName
            Next
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Adds a lstSensor row each time a sensor's value changes to a positive value, scanning clips
    ''' in order for each bus.
    ''' </summary>
    Sub sensor_load()
        If sensor_ignore Then Exit Sub

        Dim last_name As String = ""
		Dim data As New Collection
        Dim clipIndex As Integer = 0
        Dim bvc As BusVideos
        Dim clip As VideoClip
        Dim clipCount As Integer = bus_clips_total()
        Dim i As Integer
        Dim cur_time As Double = 0

        ' labels tracks the last value of each sensor, so a sensor that stays on across
        ' back-to-back clips is listed once.
        For Each bvc In bus_clips
            Dim labels As New Collection
            cur_time = 0
            For Each clip In bvc.clips
                Dim sensorNames As String = ""
                For i = 0 To clip.sensors.Length - 1
                    If i > 0 Then sensorNames = sensorNames & ","
                    ' Builds a quoted SQL IN list, doubling single quotes; a name like o'k becomes
                    ' 'o''k'.
                    sensorNames = sensorNames & "'" & Replace(clip.sensors(i).name, "'", "''") & "'"
                Next i
                ' A gap longer than clip_break_time starts a fresh state. For example, t1=100,
                ' next t0=130 and a break time of 20 give a gap of 30, so the next reading counts
                ' as new.
                If clip.t0 - cur_time > clip_break_time Then
                    labels = New Collection
                End If
                cur_time = clip.t1
                Try
                    Dim rows(,) As String = clip.sql_select("select name, value, time from sensor where name in (" & sensorNames & ")order by time", last_name)
                    ' Result rows are read from index 1; index 0 is not used as data here.
                    For i = 1 To UBound(rows)
                        Dim sLabel As String = "k" & rows(i, 0)
                        Dim val As Double = rows(i, 1)
                        Dim lv As LabelValue = Nothing
                        Dim idx As Integer = labels.Count - 1
                        While idx >= 0
                            lv = labels.Item(idx + 1)
                            If lv.Label = sLabel Then
                                Exit While
                            End If
                            idx -= 1
                        End While
                        If idx < 0 Then
                            lv = New LabelValue(sLabel, val)
                            labels.Add(lv)
                            ' Sets the stored value to the bitwise Not of the reading, so the
                            ' comparison below always counts a first reading as a change. For
                            ' example, val 1 is stored as -2 and then becomes 1, which adds a row;
                            ' val 0 is stored as -1, becomes 0 and adds nothing.
                            lv.Value = Not CLng(val)
                        End If
                        If Not lv Is Nothing Then
                            If Not lv.Value.Equals(val) Then
                                lv.Value = val
                                If val > 0 Then
                                    Dim lvi As ListViewItem = lstSensor.Items.Add("", clip.sensors(clip.sensor_index(rows(i, 0))).icon)
                                    ' Tag holds the playlist index and the sensor time, separated
                                    ' by Chr(0).
                                    lvi.Tag = clip.playlist_index & Chr(0) & rows(i, 2)
                                    lvi.SubItems.Add(readable.readable_datetime(clip.timezone_offset(rows(i, 2))))
                                    lvi.SubItems.Add(clip.busid)
                                    lvi.SubItems.Add(rows(i, 0))
                                    lvi.SubItems.Add(rows(i, 2))
                                End If
                            End If
                        End If
                    Next
                Catch ex As Exception
                End Try
                If prog.Cancelled Then Exit Sub
                clipIndex += 1
                prog.setprogress(clipIndex / clipCount, Nothing)
            Next
            If prog.Cancelled Then Exit Sub
        Next

	End Sub

	Function ValidateNMEASentence(ByVal sSentence As String) As Boolean
		Dim bIsValid As Boolean = False

		' Data is the text between "$" and the last "*", because .* is greedy. Static builds the
		' regex once per form instance.
		Static r As Regex = New Regex("\$(?<data>.*)\*(?<checksum>.*)", RegexOptions.IgnoreCase)
		Dim m As Match = r.Match(sSentence)
		If m.Success Then
			Dim i As Integer = 0
			Dim nchk As Byte = 0

			Dim sData As String = m.Groups("data").Value

			' XORs every data character. For data "AB", 0x41 Xor 0x42 = 0x03, which must equal the
			' checksum text "03".
			For i = 0 To sData.Length - 1
				nchk = nchk Xor Asc(sData.Chars(i))
			Next

			' Compared as text, as the sentence writes it: two uppercase digits.
			bIsValid = (Hex(nchk).PadLeft(2, "0"c) = m.Groups("checksum").Value)
		End If

		ValidateNMEASentence = bIsValid

	End Function

	Sub ClearGPS()
		If Not m_form_gps Is Nothing Then
			m_form_gps.Clear()
		End If
        ' Marks GPS data as not cached; gps_load sets m_bCachedGPS back to True only when it
        ' finishes uncancelled.
        m_bCachedGPS = False
        m_webPageState = PageStates.None
    End Sub

    ''' <summary>
    ''' Adds every polyline of every clip to the GPS form, but only when that form exists and is
    ''' showing a map.
    ''' </summary>
    Sub AddRoutes()

        If m_form_gps Is Nothing Then
            Exit Sub
        ElseIf Not m_form_gps.IsMap Then
            Exit Sub
        End If

        For Each bvc As BusVideos In bus_clips
            For Each clip As VideoClip In bvc.clips
                For Each route As PolyLine In clip.m_polyLines
                    m_form_gps.AddRoute(route)
                Next
            Next
        Next

    End Sub

    Sub AddMarkers()

        If m_form_gps Is Nothing Then
            Exit Sub
        ElseIf Not m_form_gps.IsMap Then
            Exit Sub
        End If

        ' Remembers the last position and sensor, so a marker coordinate that repeats the previous
        ' one is not recorded again.
        Dim nLastLatValue As Double = 0.0
        Dim nLastLonValue As Double = 0.0
        Dim nLastSensorValue As Integer = -1
        Dim nMarkerCount As Integer = 0

        For Each bvc As BusVideos In bus_clips
            For Each clip As VideoClip In bvc.clips
                If Not sensor_ignore Then
                    For i As Integer = 0 To clip.sensors.Length - 1 Step 1
                        ' display_bar is read as a Boolean, so any non-zero value (such as -1)
                        ' enables the sensor here.
                        If (clip.sensors(i).display_bar) Then
                            Dim markerName As String = ""
                            For j As Integer = 0 To clip.m_nCoords - 1 Step 1
                                If clip.m_markerCoord(j).sensorName = clip.sensors(i).name Then
                                    If Not ((clip.m_markerCoord(j).coord.Latitude() = nLastLatValue) And (clip.m_markerCoord(j).coord.Longitude() = nLastLonValue) And (clip.m_markerCoord(j).sensorName = nLastSensorValue)) Then
                                        nLastLatValue = clip.m_markerCoord(j).coord.Latitude()
                                        nLastLonValue = clip.m_markerCoord(j).coord.Longitude()
                                        nLastSensorValue = clip.m_markerCoord(j).sensorName
                                    End If
                                End If
                            Next j
                        End If
                    Next i
                End If
            Next
        Next
    End Sub

    Sub gps_load()
        Dim clipIndex As Integer = 0
        Dim clipCount As Integer = bus_clips_total()

        ' The bounds start at GPS_NULL for this load.
        m_dGpsMinLat = GPS_NULL
        m_dGpsMaxLat = GPS_NULL
        m_dGpsMinLon = GPS_NULL
        m_dGpsMaxLon = GPS_NULL

        Dim busIndex As Integer = 0

        For Each bvc As BusVideos In bus_clips
            ' Bus colours cycle through m_BusIDColour; with 3 colours, bus index 4 gets colour 1.
            ' All clips of one bus share a colour.
            Dim nColour As Integer = m_BusIDColour(busIndex Mod m_BusIDColour.Length)
            For Each clip As VideoClip In bvc.clips
                ' Resets the clip's coordinate count before CreatePolyLines and CreateMarkers
                ' build its GPS data.
                clip.m_nCoords = 0
                clip.m_colour = nColour
                CreatePolyLines(clip)
                CreateMarkers(clip)
                clipIndex += 1
                prog.setprogress(clipIndex / clipCount, Nothing)
                If prog.Cancelled Then Exit Sub
            Next
            busIndex = busIndex + 1
            If prog.Cancelled Then Exit Sub
        Next
        ' Reached only when the loop was not cancelled, so a partial load is never marked as
        ' cached.
        m_bCachedGPS = True
    End Sub

    ''' <summary>
    ''' Reads the clip's "gps" sensor rows in time order and returns what PolyLinesFromLatLng
    ''' returns. A failed query or a null result returns False.
    ''' </summary>
    Public Function CreatePolyLines(ByRef c As VideoClip) As Boolean

        Dim last_name As String = ""
        Try
            Dim clipGPS(,) As String = Nothing
            If Not clipGPS Is Nothing Then
                Return PolyLinesFromRawGPS(clipGPS, c)
            End If

            clipGPS = c.sql_select("select time, value from sensor where name='gps' order by time", last_name)
            If Not clipGPS Is Nothing Then
                Return PolyLinesFromLatLng(clipGPS, c)
            End If
        Catch ex As Exception
        End Try

        Return False

    End Function

End Class
