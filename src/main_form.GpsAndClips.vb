' Turns GPS rows from a clip's sensor tables into map polylines and sensor-event markers, and
' manages the form's loaded clips, time selection, calendar cache and player pause state. Each
' sensor table has row 0 as column names, column 0 as time and column 1 as value. The
' PolyLinesFrom* functions append polylines to the clip and widen the shared GPS bounding-box
' fields. CreateMarkers queries sensor events and hands candidate GPS rows to MarkersFromRawGPS or
' MarkersFromLatLng, which append to the clip's marker array. bus_clips holds BusVideos groups of
' VideoClip objects that the lookup, counting and drawing methods scan, and pause_push and
' pause_pop are meant to be called in matching pairs.
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class main_form
    Inherits System.Windows.Forms.Form

    Friend WithEvents MonthCalendar As System.Windows.Forms.MonthCalendar
    Friend WithEvents menu_copy As System.Windows.Forms.MenuItem
    Friend WithEvents m_player As AxGLPlayerCtlLib.AxGLPlayerCtl

    Public lastView As Integer

    ''' <summary>
    ''' Bounding box of every GPS point parsed so far, across all clips; the PolyLinesFrom* methods
    ''' seed all four values from the first point while m_dGpsMinLat equals GPS_NULL, and after that
    ''' they only widen it.
    ''' </summary>
    Private m_dGpsMinLat As Double
    Private m_dGpsMaxLat As Double
    Private m_dGpsMinLon As Double
    Private m_dGpsMaxLon As Double

    Private m_sSelectedDate As String
    Private m_playList() As String
    ''' <summary>
    ''' ClearCache sets both arrays to Nothing; bus_clips_load_dir uses m_sVideoDates(0) as the date
    ''' to select when lastView is 1.
    ''' </summary>
    Private m_sVideoDates() As String

    Public sensor_ignore As Boolean

    'current selection
    Private sel_t0 As Double
    ''' <summary>
    ''' sel_t0 and sel_t1 may be in either order (graph_draw_selection swaps them), and
    ''' ClearSelection sets both to -1.
    ''' </summary>
    Private sel_t1 As Double
    Private sel_busid As String
    Private sel_ok As Boolean
    Private sel_c0 As VideoClip
    Private sel_c1 As VideoClip
    ''' <summary>
    ''' ClearSelection calls Clear on this collection, so it must already exist before the first
    ''' ClearSelection or Reset.
    ''' </summary>
    Private sel_cameras As Collection
    Private sel_mail As Boolean

    Private last_timebar_drawn As Boolean

    ''' <summary>
    ''' Collection of BusVideos, each holding VideoClip objects; bus_clips_clear replaces it with a
    ''' new empty collection.
    ''' </summary>
    Private bus_clips As Collection

    Private prog As Progress

    ''' <summary>
    ''' Nesting depth of pause_push calls; pause_old holds the player's pause state saved by the
    ''' outermost push.
    ''' </summary>
    Private pause_stack As Integer
    Private pause_old As Long

    ''' <summary>
    ''' Builds a single polyline from the $GPGGA rows of a raw NMEA table and DP-encodes every
    ''' polyline on the clip. It returns True whenever the table has at least one data row, even if
    ''' no fix could be parsed.
    ''' </summary>
    Public Function PolyLinesFromRawGPS(ByRef tbl(,) As String, ByRef c As VideoClip) As Boolean
        Dim rc As Boolean = False
        Static srx As New Regex("(?<degrees>[0-9]*)(?<minutes>[0-9]{2}\.[0-9]*)", RegexOptions.IgnoreCase)
        Dim pl As PolyLine = Nothing
        ' UBound of the first dimension is 0 when only the column-name row exists, and then
        ' nothing is done.
        If (UBound(tbl) > 0) Then
            For row As Integer = LBound(tbl, 1) + 1 To UBound(tbl, 1)
                Dim t As Double = tbl(row, 0)
                Dim val As String = tbl(row, 1)
                If Not ValidateNMEASentence(val) Then
                    Continue For
                End If
                Dim parts() As String = val.Split(",")
                ' After the split, GGA fields 2 to 5 are latitude, N/S, longitude and E/W;
                ' sentence types not listed below fall through and are skipped.
                Select Case parts(0)
                    Case "$GPGGA"
                        Dim mlat As Match = srx.Match(parts(2))
                        Dim mlon As Match = srx.Match(parts(4))
                        If mlat.Success And mlon.Success Then
                            ' The greedy degrees group backtracks so that the minutes group gets
                            ' the last two digits before the dot. For example, "4807.038" splits
                            ' into degrees "48" and minutes "07.038", giving 48 + 7.038/60 =
                            ' 48.1173.
                            Dim lat As Double = CType(mlat.Groups("degrees").Value, Double) + CType(mlat.Groups("minutes").Value, Double) / 60
                            If parts(3) = "S" Then lat = -lat
                            Dim lon As Double = CType(mlon.Groups("degrees").Value, Double) + CType(mlon.Groups("minutes").Value, Double) / 60
                            If parts(5) = "W" Then lon = -lon
                            ' The line is created on the first valid fix, in the clip's colour;
                            ' raw rows never split it, so a gap in the data is drawn as a straight
                            ' segment.
                            If (pl Is Nothing) Then
                                pl = New PolyLine(c.m_colour, 3, 0.9)
                            End If
                            pl.AddCoordinate(lat, lon)
                            If m_dGpsMinLat = GPS_NULL Then
                                m_dGpsMinLat = lat
                                m_dGpsMaxLat = lat
                                m_dGpsMinLon = lon
                                m_dGpsMaxLon = lon
                            End If
                            If lat < m_dGpsMinLat Then m_dGpsMinLat = lat
                            If lat > m_dGpsMaxLat Then m_dGpsMaxLat = lat
                            If lon < m_dGpsMinLon Then m_dGpsMinLon = lon
                            If lon > m_dGpsMaxLon Then m_dGpsMaxLon = lon
                        End If
                    Case "$GPVTG", "$GPRMC", "$GPRMA"
                        'ignore these GPS sentences
                End Select
            Next
            If Not (pl Is Nothing) Then
                c.m_polyLines.Add(pl)
                pl = Nothing
            End If
            ' Encodes every polyline on the clip, so lines added by earlier calls are encoded
            ' again as well.
            For Each p As PolyLine In c.m_polyLines
                p.DPEncode(18, 2, 0.00001, True)
            Next
            rc = True
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Same job as PolyLinesFromRawGPS, but for values such as "48'07.038N 011'31.000E". An empty
    ''' or "0" value closes the current polyline, so gaps split the track into separate lines.
    ''' </summary>
    Public Function PolyLinesFromLatLng(ByRef tbl(,) As String, ByRef c As VideoClip) As Boolean
        Dim rc As Boolean = False
        Dim lat, lon As Double
        Static srx As New Regex("(?<degrees_lat>[0-9]*)'(?<minutes_lat>[0-9]{2}\.[0-9]*)(?<compass_lat>[NS]) (?<degrees_lon>[0-9]*)'(?<minutes_lon>[0-9]{2}\.[0-9]*)(?<compass_lon>[EW])", RegexOptions.IgnoreCase)
        Dim pl As PolyLine = Nothing
        If (UBound(tbl) > 0) Then
            For row As Integer = LBound(tbl, 1) + 1 To UBound(tbl, 1)
                Dim t As Double = tbl(row, 0)
                Dim val As String = tbl(row, 1)
                ' A gap only ends a line that has points; consecutive gap rows add nothing.
                If (val = "") OrElse (val = "0") Then
                    'store gap in line
                    If Not (pl Is Nothing) Then
                        c.m_polyLines.Add(pl)
                        pl = Nothing
                    End If
                    Continue For
                End If
                Dim m As Match = srx.Match(val)
                If (m.Success) Then
                    ' The group strings are converted to Double implicitly. For example, "48" and
                    ' "07.038" give 48 + 7.038/60 = 48.1173, which is negated for S.
                    lat = (m.Groups("degrees_lat").Value) + (m.Groups("minutes_lat").Value) / 60
                    If (m.Groups("compass_lat").Value = "S") Then
                        lat = -lat
                    End If
                    lon = (m.Groups("degrees_lon").Value) + (m.Groups("minutes_lon").Value) / 60
                    If (m.Groups("compass_lon").Value = "W") Then
                        lon = -lon
                    End If
                    If (pl Is Nothing) Then
                        pl = New PolyLine(c.m_colour, 3, 0.9)
                    End If
                    pl.AddCoordinate(lat, lon)

                    If m_dGpsMinLat = GPS_NULL Then
                        m_dGpsMinLat = lat
                        m_dGpsMaxLat = lat
                        m_dGpsMinLon = lon
                        m_dGpsMaxLon = lon
                    End If
                    If lat < m_dGpsMinLat Then m_dGpsMinLat = lat
                    If lat > m_dGpsMaxLat Then m_dGpsMaxLat = lat
                    If lon < m_dGpsMinLon Then m_dGpsMinLon = lon
                    If lon > m_dGpsMaxLon Then m_dGpsMaxLon = lon
                End If
            Next
            If Not (pl Is Nothing) Then
                c.m_polyLines.Add(pl)
                pl = Nothing
            End If
            For Each p As PolyLine In c.m_polyLines
                p.DPEncode(18, 2, 0.00001, True)
            Next
            rc = True
        End If
        Return rc
    End Function

    ''' <summary>
    ''' For each enabled sensor's value=1 events, adds one marker at the nearest GPS fix. Any
    ''' exception ends the work silently, keeping the markers added so far.
    ''' </summary>
    Public Function CreateMarkers(ByRef c As VideoClip) As Boolean
        Dim rc As Boolean = False
        ' When sensor_ignore is set, no queries run and no markers are added.
        If (sensor_ignore) Then
            Return rc
        End If
        Dim trace As String = ""
        Dim tbl(,) As String
        Dim names As String = ""
        Try
            With c
                'create comma separated string of sensors that in are display bar
                'allows more than one sensor to be selected
                For i As Integer = 0 To .sensors.Length - 1
                    If .sensors(i).display_bar <> 0 Then
                        If (names.Length > 0) Then names = names & ","
                        ' Single quotes are doubled so that the name is a valid SQL literal; for
                        ' example, door's becomes 'door''s'.
                        names = names & "'" & Replace(.sensors(i).name, "'", "''") & "'"
                    End If
                Next
                'get table of times and sensor names that are non-zero
                If (names.Length <> 0) Then
                    ' Result columns are time, value and name; the name (column 2) is stored on
                    ' the marker.
                    tbl = c.sql_select("select time, value, name from sensor where name in (" & names & ") and value=1", trace)
                    ' The raw query keeps GGA rows whose rounded time is within 2 s of the event.
                    ' For an event at 100.4, the bounds are 98.4 and 102.4, so only rounded times
                    ' 99 to 102 pass.
                    For row As Integer = LBound(tbl, 1) + 1 To UBound(tbl, 1)
                        'for each sensor event
                        'get the GPS coord closest to the sensor time
                        'first try to use GGA from raw
                        Dim coord(,) As String = c.sql_select("select time, value from sensor where name='gps-raw' and value like '$GPGGA%' and round(time,0) >= " & tbl(row, 0) - 2 & " and round(time,0) <= " & tbl(row, 0) + 2, trace)
                        ' Nothing, or only row 0 with the column names, means no raw GGA rows in
                        ' the window. In that case the whole 'gps' table is searched instead.
                        If (coord IsNot Nothing AndAlso UBound(coord, 1) > 0) Then
                            'create marker from raw GPS data
                            MarkersFromRawGPS(coord, c, tbl(row, 2), tbl(row, 0))
                            Continue For
                        End If
                        'next try older lat/lng based gps data
                        coord = c.sql_select("select time, value from sensor where name='gps'", trace)
                        ' This fallback reads every 'gps' row of the clip without a time window;
                        ' MarkersFromLatLng then enforces the 20 s limit itself.
                        If (coord IsNot Nothing) Then
                            'create marker from LatLng GPS data
                            MarkersFromLatLng(coord, c, tbl(row, 2), tbl(row, 0))
                            Continue For
                        End If
                        'other GPS formats can be added here
                    Next
                End If
            End With
        Catch ex As Exception
        End Try
        Return rc
    End Function

    ''' <summary>
    ''' Picks the valid GGA row with fix quality of at least 4 that lies closest in time to
    ''' sensorTime, strictly under 20 s, and appends one marker from it.
    ''' </summary>
    Private Sub MarkersFromRawGPS(ByRef tbl(,) As String, ByRef c As VideoClip, ByVal sensorName As String, ByVal sensorTime As Double)
        Dim lat, lon As Double
        Static srx As New Regex("(?<degrees>[0-9]*)(?<minutes>[0-9]{2}\.[0-9]*)", RegexOptions.IgnoreCase)
        Dim row_inc As Integer = 0
        Dim timeDiff As Double = 20 'start with a large timediff in seconds
        'find which row has the closest time to the sensor's time
        For row As Integer = 1 To UBound(tbl, 1)
            Dim val As String = tbl(row, 1)
            If Not ValidateNMEASentence(val) Then
                Continue For
            End If
            'ignore gga sentences where the GPS Quality Indicator is less than 4 (4=RTK-FixedInteger)
            Dim nmea() As String = val.Split(",")
            If (nmea(7) >= 4) Then
                ' This is the absolute time difference; because the test is strict, a tie keeps
                ' the earlier row.
                Dim t As Double = sensorTime - tbl(row, 0)
                If (t < 0) Then
                    t = -t
                End If
                If (t < timeDiff) Then
                    'this sentence is closer in time to the sensor time than previous sentences
                    'so keep this sentence
                    row_inc = row
                    timeDiff = t
                End If
            End If
        Next
        'create marker from the GPS data with the closest time to the sensor time; row 0 holds the
        'column names, so without a usable fix there is no marker
        If row_inc = 0 Then Exit Sub
        Dim rowTime As Double = tbl(row_inc, 0)
        Dim rowVal As String = tbl(row_inc, 1)
        ' The chosen row is parsed the same way as in PolyLinesFromRawGPS; if the regex fails, no
        ' marker is added.
        If ValidateNMEASentence(rowVal) Then
            Dim parts() As String = rowVal.Split(",")
            Dim mlat As Match = srx.Match(parts(2))
            Dim mlon As Match = srx.Match(parts(4))
            If mlat.Success And mlon.Success Then
                lat = CType(mlat.Groups("degrees").Value, Double) + CType(mlat.Groups("minutes").Value, Double) / 60
                If parts(3) = "S" Then lat = -lat
                lon = CType(mlon.Groups("degrees").Value, Double) + CType(mlon.Groups("minutes").Value, Double) / 60
                If parts(5) = "W" Then lon = -lon
                ' The array is kept one slot past the count before writing: a first marker creates
                ' slot 0, and later ones grow it to index m_nCoords, which then becomes the new
                ' count.
                If (c.m_markerCoord Is Nothing) Then
                    ReDim Preserve c.m_markerCoord(0)
                Else
                    ReDim Preserve c.m_markerCoord(c.m_nCoords)
                End If
                c.m_markerCoord(c.m_nCoords).coord = New Coordinate(lat, lon)
                c.m_markerCoord(c.m_nCoords).sensorName = sensorName
                c.m_nCoords += 1
            End If
        End If
    End Sub


    ''' <summary>
    ''' Same selection as MarkersFromRawGPS, without a quality filter. Because the input covers the
    ''' whole clip, the 20 s limit decides: with an event at 500 s, a fix at 515 s qualifies, but if
    ''' the nearest fix is at 521 s there is no marker.
    ''' </summary>
    Private Sub MarkersFromLatLng(ByRef tbl(,) As String, ByRef c As VideoClip, ByVal sensorName As String, ByVal sensorTime As Double)
        Dim lat, lon As Double
        Static srx As New Regex("(?<degrees_lat>[0-9]*)'(?<minutes_lat>[0-9]{2}\.[0-9]*)(?<compass_lat>[NS]) (?<degrees_lon>[0-9]*)'(?<minutes_lon>[0-9]{2}\.[0-9]*)(?<compass_lon>[EW])", RegexOptions.IgnoreCase)
        Dim row_inc As Integer = 0
        Dim timeDiff As Double = 20 'start with a large timediff in seconds
        'find which row has the closest time to the sensor's time
        For row As Integer = 1 To UBound(tbl, 1)
            Dim t As Double = sensorTime - tbl(row, 0)
            If (t < 0) Then t = -t
            If (t < timeDiff) Then
                row_inc = row
                timeDiff = t
            End If
        Next
        'create marker from the GPS data with the closest time to the sensor time; row 0 holds the
        'column names, so without a fix within 20 s there is no marker
        If row_inc = 0 Then Exit Sub
        Dim rowTime As Double = tbl(row_inc, 0)
        Dim rowVal As String = tbl(row_inc, 1)
        Dim m As Match = srx.Match(rowVal)
        If (m.Success) Then
            lat = (m.Groups("degrees_lat").Value) + (m.Groups("minutes_lat").Value) / 60
            If (m.Groups("compass_lat").Value = "S") Then lat = -lat
            lon = (m.Groups("degrees_lon").Value) + (m.Groups("minutes_lon").Value) / 60
            If (m.Groups("compass_lon").Value = "W") Then lon = -lon
            If (c.m_markerCoord Is Nothing) Then
                ReDim Preserve c.m_markerCoord(0)
            Else
                ReDim Preserve c.m_markerCoord(c.m_nCoords)
            End If
            c.m_markerCoord(c.m_nCoords).coord = New Coordinate(lat, lon)
            c.m_markerCoord(c.m_nCoords).sensorName = sensorName
            c.m_nCoords += 1
        End If
    End Sub

    Private Function IsNetworkAvailable() As Boolean
        ' NetworkInterface.GetIsNetworkAvailable reports whether any interface other than loopback
        ' or tunnel is up; it does not test reachability.
        Return NetworkInterface.GetIsNetworkAvailable()
    End Function

    ''' <summary>
    ''' Makes a blocking web request to the map service's home page; any exception, including
    ''' timeouts and error status codes, yields False. The response is closed to release its
    ''' connection.
    ''' </summary>
    Private Function IsServiceAvailable() As Boolean
        Dim rc As Boolean = False
        Dim siteAddress As New Uri("http://maps.google.com/")
        Dim siteRequest As WebRequest = Nothing
        Dim siteResponse As WebResponse = Nothing
        Try
            siteRequest = WebRequest.Create(siteAddress)
            siteResponse = siteRequest.GetResponse
            rc = True
        Catch ex As Exception
        End Try
        If siteResponse IsNot Nothing Then
            siteResponse.Close()
        End If
        siteRequest = Nothing
        Return rc
    End Function

    ''' <summary>
    ''' Only the outermost push saves and pauses the player; nested pushes only increment the depth.
    ''' </summary>
    Public Sub pause_push()
        pause_stack += 1
        If (pause_stack > 1) Then Return
        ' If extra pops had left the depth below zero, this resets it so that the next pop
        ' restores the state again.
        pause_stack = 1
        'save current pause state
        If m_player IsNot Nothing Then
            pause_old = m_player.GetPause()
            m_player.SetPause(1)
        End If
    End Sub

    ''' <summary>
    ''' Only the pop that brings the depth to zero or below restores pause_old. For example, push,
    ''' push, pop, pop restores the state only on the last pop.
    ''' </summary>
    Public Sub pause_pop()
        pause_stack -= 1
        If (pause_stack > 0) Then Return
        ' Clamping stops an unmatched pop from leaving a negative depth, although each such pop
        ' reapplies pause_old.
        pause_stack = 0
        'restore saved pause state
        If m_player IsNot Nothing Then
            m_player.SetPause(pause_old)
        End If
    End Sub

    ''' <summary>
    ''' Clears clips, sensors, GPS data, selection and calendar before redrawing, so that graph_draw
    ''' paints an empty view. With bKeepCache, the cached playlist and bolded dates survive.
    ''' </summary>
    Public Sub Reset(Optional ByVal bKeepCache As Boolean = False)
        bus_clips_clear()
        ClearSensorList()
        ClearClipList()
        ClearGPS()
        ClearSelection()
        ClearCalendar()
        If Not bKeepCache Then ClearCache()
        graph_draw()
        player_status("")
        menu_copy.Enabled = False
        last_timebar_drawn = False
    End Sub

    Public Sub ClearCache()
        'clear cache
        m_playList = Nothing
        m_sVideoDates = Nothing
        ' UpdateBoldedDates repaints the calendar; removing the dates alone does not.
        MonthCalendar.RemoveAllBoldedDates()
        MonthCalendar.UpdateBoldedDates()
    End Sub

    Public Sub ClearSelection()
        ' A time of -1 marks "no selection", and sel_ok False makes graph_draw_selection draw
        ' nothing.
        sel_t0 = -1
        sel_t1 = -1
        sel_busid = ""
        sel_cameras.Clear()
        sel_mail = False
        sel_ok = False
        sel_c0 = Nothing
        sel_c1 = Nothing
    End Sub

    Public Sub ClearCalendar()
        m_sSelectedDate = ""
    End Sub

    Public Sub bus_clips_clear()
        ' Emptying the player's playlist together with the collection means clip lookups find
        ' nothing until clips are loaded again.
        If m_player IsNot Nothing Then m_player.PlayListClear()
        bus_clips = New Collection()
    End Sub

    ''' <summary>
    ''' Collects the directory's .avi files, sorts the paths, caches them, marks their dates on the
    ''' calendar and loads them as clips. Cancelling through prog stops the load, and an enumeration
    ''' error keeps whatever files were already collected.
    ''' </summary>
    Public Sub bus_clips_load_dir(ByVal d As String)
        Dim playlist() As String = Nothing
        'enumerate avi files
        'add ascending sort based on filename
        'load files into player playlist
        Try
            Dim dir As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(d)
            Dim files() As System.IO.FileInfo = dir.GetFiles("*.avi")
            Dim f As System.IO.FileInfo
            For Each f In files
                If (playlist Is Nothing) Then
                    ReDim playlist(0)
                Else
                    ' The array grows by one per file, and the new last slot receives the file's
                    ' full path.
                    ReDim Preserve playlist(playlist.Length)
                End If
                playlist(playlist.Length - 1) = f.FullName
                If prog.Cancelled Then
                    Exit Sub
                End If
            Next
        Catch ex As Exception
        End Try
        If playlist IsNot Nothing Then
            Array.Sort(playlist)
            'load the playlist into the player
            CachePlayList(playlist)
            AddVideoDate(playlist)
            CreateBoldedDates(playlist)

            Dim sDate As String = "" 'select last available date
            ' sDate stays empty unless lastView is 1 and dates exist.
            If (lastView = 1 AndAlso m_sVideoDates IsNot Nothing) Then
                sDate = m_sVideoDates(0)
            End If
            bus_clips_load_list(playlist, sDate)

            If prog.Cancelled Then
                Exit Sub
            End If
            'store directory containing videos
            Try
                Dim sw As StreamWriter = New StreamWriter(IO.Path.Combine(d, "viewer.txt"))
                sw.Write("foo")
                sw.Close()
            Catch ex As Exception
            End Try
        End If
    End Sub

    'display error message
    Public Sub ErrMsg(ByVal msg As String, Optional ByVal title As String = "")
        prog.ErrMsg(msg, title)
    End Sub

    ''' <summary>
    ''' Returns the item stored under key, or Nothing when Collection.Item throws for a missing key;
    ''' an item stored as Nothing cannot be told apart from a missing one.
    ''' </summary>
    Public Function collection_exists(ByVal col As Collection, ByVal key As String)
        Try
            Dim o = col.Item(key)
            Return (o)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function bus_clips_total() As Integer
        Dim total As Integer = 0
        ' Counts clips across all buses, not buses.
        For Each b As BusVideos In bus_clips
            For Each c As VideoClip In b.clips
                total += 1
            Next
        Next
        Return total
    End Function

    ''' <summary>
    ''' Hit test on the clip rectangles, edges inclusive, with y1 as the top and y0 as the bottom;
    ''' when rectangles overlap, the first clip in collection order wins.
    ''' </summary>
    Public Function clip_by_xy(ByVal x As Long, ByVal y As Long) As VideoClip
        For Each b As BusVideos In bus_clips
            For Each c As VideoClip In b.clips
                If ((c.x0 <= x) And (x <= c.x1) And (c.y1 <= y) And (y <= c.y0)) Then
                    Return c
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first clip whose playlist_index matches; any exception during the scan also
    ''' yields Nothing.
    ''' </summary>
    Public Function clip_by_index(ByVal index As Long) As VideoClip
        Try
            For Each b As BusVideos In bus_clips
                For Each c As VideoClip In b.clips
                    If (c.playlist_index = index) Then
                        Return c
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Shades, in translucent green, the part of each clip of the selected bus that the selected
    ''' time span covers. Times map linearly onto the clip's x range. For example, with a clip
    ''' covering 100 to 200 s at x 10 to 110 and a selection of 150 to 250 s, x0 = 10 + 50*100/100 =
    ''' 60 and x1 is clipped to 110.
    ''' </summary>
    Public Sub graph_draw_selection(ByRef gr As Graphics)
        If Not (sel_ok) Then Exit Sub
        ' A zero-length selection draws nothing.
        If (sel_t1 = sel_t0) Then Exit Sub
        Dim t0, t1 As Double
        Dim x0, x1 As Long
        t0 = sel_t0
        t1 = sel_t1
        If t1 < t0 Then
            'swap t0 and t1
            Dim t As Double
            t = t0
            t0 = t1
            t1 = t
        End If
        If gr Is Nothing Then Exit Sub
        Dim brush As Brush = New SolidBrush(Color.FromArgb(200, 0, 128, 0))
        For Each b As BusVideos In bus_clips
            For Each c As VideoClip In b.clips
                ' The overlap test skips clips that end before t0 or start after t1.
                If ((sel_busid = c.busid) And (Not ((c.t0 > t1) Or (c.t1 < t0)))) Then
                    ' If a clip's t0 equals its t1, the division gives infinity or NaN; the
                    ' conversion to Long then throws, and only that clip is skipped.
                    Try
                        If (t0 < c.t0) Then
                            x0 = c.x0
                        Else
                            x0 = c.x0 + ((t0 - c.t0) * (c.x1 - c.x0) / (c.t1 - c.t0))
                        End If
                        If (c.t1 < t1) Then
                            x1 = c.x1
                        Else
                            x1 = c.x0 + ((t1 - c.t0) * (c.x1 - c.x0) / (c.t1 - c.t0))
                        End If
                        ' The +1 terms make both pixel ends inclusive, so the rectangle spans from
                        ' y1 to y0.
                        gr.FillRectangle(brush, x0, c.y1, (x1 - x0) + 1, (c.y0 - c.y1) + 1)
                    Catch ex As Exception
                        'catch any drawing errors
                    End Try
                End If
            Next
        Next
        brush.Dispose()
    End Sub

End Class
