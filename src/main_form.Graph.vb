' Builds and draws the clip timeline graph, filters clips by a calendar date, and keeps a few view
' settings in the registry. FilterList loads the clip list, then bus_clips_loaded runs each stage
' in order. calc_time_intervals merges overlapping clip times. graph_draw then lays those
' intervals out on bitmaps, and bus_clips_draw gives every clip its x/y box. Sensor and speed
' overlays are drawn into that box from each clip's SQLite database. The fields time_intervals,
' time_total and the clip coordinates are shared across these steps, so the timeline must be
' computed before any drawing, and drawing must happen before graph_EnsureVisible can place a
' clip.
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Diagnostics


Partial Public Class main_form
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Each Push gives the share of overall progress reached when its stage ends (0.3, 0.6, 0.9,
    ''' 1.0). Cancellation is checked after each Pop, so a cancel skips every later stage.
    ''' </summary>
    Public Sub bus_clips_loaded()
        ' called after the list of video clips is generated.

        prog.Push(0.3, "Clip Timeline")
        ' The order matters: graph_draw reads time_total and time_intervals, which
        ' calc_time_intervals has just rebuilt.
        calc_time_intervals()
        graph_draw()
        prog.Pop()
        If prog.Cancelled Then Exit Sub

        prog.Push(0.6, "Sensor List")
        sensor_load()
        prog.Pop()
        If prog.Cancelled Then Exit Sub

        prog.Push(0.9, "GPS Data")
        gps_load()
        prog.Pop()
        If prog.Cancelled Then Exit Sub

        ' No work happens between this Push and Pop; together they only move the progress display
        ' to completion with the final label.
        prog.Push(1.0, "Playing video")
        prog.Pop()

    End Sub


    ''' <summary>
    ''' Normalizes the path, then tries the underscore-style name pattern and, if that fails, the
    ''' hyphen-style one. Returns True only when the captured eight-digit yyyyMMdd group equals
    ''' targetDate exactly as a string; it returns False when neither pattern matches.
    ''' </summary>
    Private Function CompareDates(ByVal path As String, ByVal targetDate As String) As Boolean
        ' path is assumed to be file.avi
        Dim bRet As Boolean = False
        ' Static, so each regex is built once for this form instead of on every call; both
        ' patterns are anchored to the end of the path with $.
        Static rgAvi As New System.Text.RegularExpressions.Regex("_(?<date>[0-9]{8})-[0-9]{6}_[a-z0-9]{1}[0-9]{3}n[0-9]{1}.*\.avi$", RegexOptions.IgnoreCase)
        Static rgTranAVI As New System.Text.RegularExpressions.Regex("-(?<date>[0-9]{8})-[0-9]{6}-[0-9]{2}\.avi$", RegexOptions.IgnoreCase)

        path = IO.Path.GetFullPath(path)

        Dim matchAvi As System.Text.RegularExpressions.Match

        matchAvi = rgAvi.Match(path)
        If Not matchAvi.Success Then
            matchAvi = rgTranAVI.Match(path)
        End If

        If matchAvi.Success Then
            bRet = targetDate.Equals(matchAvi.Groups("date").Value)
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Returns the earlier end of the selection, so a selection dragged in either direction gives
    ''' the same start; if both ends are equal, sel_t1 is returned.
    ''' </summary>
    Private Function GetSelectionDate() As Double
        Dim t_at As Double

        If sel_t0 < sel_t1 Then
            t_at = sel_t0
        Else
            t_at = sel_t1
        End If
        Return t_at
    End Function


    ''' <summary>
    ''' Reset(True) runs before any early return, so the view is cleared even when nothing gets
    ''' loaded. An empty targetDate means no date filter.
    ''' </summary>
    Private Sub FilterList(Optional ByVal targetDate As String = "")
        '/// Filter listview elements based on optional filters
        '// Reset elapsed time and selections (basic reset)
        Reset(True)

        If m_playList Is Nothing Then
            Return
        End If
        ' Dates are compared as exact strings against m_sVideoDates, so they must use the same
        ' yyyyMMdd form that MonthCalendar_DateSelected produces; a date with no clips returns and
        ' leaves the view empty.
        If targetDate <> "" Then
            If m_sVideoDates Is Nothing Then
                Return
            End If

            Dim bFound As Boolean = False
            Dim str As String
            For Each str In m_sVideoDates
                If str.Equals(targetDate) Then
                    bFound = True
                    Exit For
                End If
            Next
            If Not bFound Then
                Return
            End If
        End If

        '' Commence list filtering
        prog.Start("Loading Videos", "Reading list of video clips")

        ' After a cancel during loading or drawing, Reset(False) is called, and prog.Done and play
        ' are skipped.
        bus_clips_load_list(m_playList, targetDate)
        If prog.Cancelled Then
            Reset(False)
            Exit Sub
        End If

        bus_clips_loaded()
        If prog.Cancelled Then
            Reset(False)
            Exit Sub
        End If
        prog.Done()
        play()

        If bus_clips_total() > 0 Then
            ' Start adding map points here
            If m_form_gps IsNot Nothing AndAlso m_form_gps.Visible Then
                ' The map is centred on the midpoint of the GPS bounding box, e.g. latitudes 40.0
                ' to 40.2 give 40.1. It is only regenerated when the GPS form exists and is
                ' visible.
                Dim dLat As Double = (m_dGpsMinLat + m_dGpsMaxLat) / 2
                Dim dLon As Double = (m_dGpsMinLon + m_dGpsMaxLon) / 2
                GenerateHTML(dLat, dLon, GPS_ZOOM)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Flattens every clip of every bus, sorts them by t0 and merges them into time intervals,
    ''' recording each clip's interval_index for bus_clips_draw. The array always keeps one unused
    ''' slot at UBound, which is why loops stop at UBound - 1. Example: clips [0,10], [5,20] and
    ''' [30,40] give interval 0 = [0,20] and interval 1 = [30,40], with time_total 30, time_min 0
    ''' and time_max 40.
    ''' </summary>
    Private Function calc_time_intervals() As Array
        Dim bus As BusVideos
        Dim clip As VideoClip
        Dim clips() As VideoClip = {}
        Dim i, j As Long

        time_intervals = New time_interval(0) {}

        For Each bus In bus_clips
            For Each clip In bus.clips
                ' The array grows by one element per clip; i starts at 0.
                ReDim Preserve clips(i)
                clips(i) = clip
                i += 1
            Next
        Next

        If clips IsNot Nothing Then

            Array.Sort(clips, New VideoClip.CompareT0())

            ' should be sorted by initial time
            For Each clip In clips
                ' loop over existing time intervals, look for
                ' an intersection
                For j = 0 To UBound(time_intervals) - 1
                    ' The overlap test is inclusive, so a clip that starts exactly where an
                    ' interval ends is merged into it.
                    If clip.t0 <= time_intervals(j).t1 And clip.t1 >= time_intervals(j).t0 Then
                        ' this clip overlaps this time interval, so combine them
                        clip.interval_index = j
                        If time_intervals(j).t0 > clip.t0 Then time_intervals(j).t0 = clip.t0
                        If time_intervals(j).t1 < clip.t1 Then time_intervals(j).t1 = clip.t1
                        Exit For
                    End If
                Next

                ' When the loop finishes without Exit For, j ends at UBound, so this branch means
                ' no interval overlapped. The new interval fills the spare slot, and the array is
                ' grown by one so a new spare slot remains.
                If j >= UBound(time_intervals) Then
                    ' this is the first clip (if time intervals only
                    ' contains one dimension) or else no overlap was
                    ' found, so add this as a new time interval
                    j = UBound(time_intervals)
                    ReDim Preserve time_intervals(j + 1)
                    time_intervals(j).t0 = clip.t0
                    time_intervals(j).t1 = clip.t1
                    clip.interval_index = j
                End If
            Next
        End If

        ' time_total adds up the merged interval lengths and excludes the gaps between them. With
        ' no intervals this loop does not run: time_total becomes 0, and time_min and time_max
        ' keep their old values.
        time_total = 0
        For j = 0 To UBound(time_intervals) - 1
            time_total += time_intervals(j).t1 - time_intervals(j).t0

            If j = 0 Or time_min > time_intervals(j).t0 Then time_min = time_intervals(j).t0
            If j = 0 Or time_max < time_intervals(j).t1 Then time_max = time_intervals(j).t1
        Next

        Return time_intervals
    End Function

    ''' <summary>
    ''' Below 1 second per pixel is never used: the scale is 1 s/pixel when time_total fits within
    ''' 60 times the panel width, otherwise 60 s/pixel. Example: an 800-pixel panel at 3600 s gives
    ''' 1 s/pixel and x1 = 3600; above 48000 s the scale switches to 60 s/pixel.
    ''' </summary>
    Public Sub graph_draw()
        If graph_panel.Size.Width <= 0 Or graph_panel.Size.Height <= 0 Then Exit Sub

        Dim c0 As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        ' pause_push is paired with pause_pop, and the cursor is restored, on both exit paths
        ' below.
        pause_push()

        ' now create bitmaps with the correct size including spaces between
        ' the dates

        ' set the scale on the bitmap
        If time_total <= 60 * graph_panel.Size.Width Then graph_sec_per_pixel = 1.0 Else graph_sec_per_pixel = 60.0

        Dim i As Integer
        For Each bus As BusVideos In bus_clips
            For Each clip As VideoClip In bus.clips
                i += 1
            Next
        Next

        ' total width of the graph
        Dim x0 As Integer = 0
        Dim x1 As Integer = CInt(time_total / graph_sec_per_pixel)
        ' total hight of the graph
        Dim y0 As Integer = CInt(bus_clips.Count * graph_bus_height)
        Dim y1 = 0

        ' some exit conditions
        If x1 <= 0 Or y0 <= 0 Then
            graph_bg = New Bitmap(graph_panel.Size.Width, graph_panel.Size.Height)
            graph_fg = New Bitmap(graph_panel.Size.Width, graph_panel.Size.Height)
            graph_panel.ImageBG = graph_bg
            graph_panel.ImageFG = graph_fg
            Me.Cursor = c0
            pause_pop()
            Exit Sub
        End If

        ' graphics
        Dim gr As Graphics
        ' Adds 2 pixels per interval boundary, matching the 2-pixel cap on gaps in bus_clips_draw.
        ' The bitmap is never smaller than the panel.
        Dim w As Integer = x1 + UBound(time_intervals) * 2
        Dim h As Integer = y0

        ' make it at least wide enough to show the whole graph
        If w < graph_panel.Size.Width Then w = graph_panel.Size.Width
        ' at least tall enough to leave margin
        If h < graph_panel.Size.Height Then h = graph_panel.Size.Height

        Try
            ' if the number of videos is zero, it will cause an error

            graph_bg = New Bitmap(w, h)

            gr = Graphics.FromImage(graph_bg)
            bus_clips_draw(gr, x0, x1, y0, y1)
            gr.Dispose()

            graph_panel.ImageBG = graph_bg

            ' When sensor_ignore is set, graph_fg and ImageFG are left as they were.
            If Not sensor_ignore Then

                graph_fg = New Bitmap(w, h)

                gr = Graphics.FromImage(graph_fg)
                bus_clips_draw_sensors(gr)
                gr.Dispose()

                graph_panel.ImageFG = graph_fg
            End If
        Catch ex As Exception
            ' Any drawing exception is reported here; the cursor and the pause state are still
            ' restored after the Try.
            MsgBox("Error drawing graph: " & ex.Message & "Stack: " & _
                   ex.StackTrace, MsgBoxStyle.Critical, "Error drawing graph")
        End Try

        Me.Cursor = c0
        pause_pop()
    End Sub


    ''' <summary>
    ''' time is an offset from the clip's start. It is turned into pixels using the clip's own
    ''' seconds per pixel, e.g. a 600 s clip 300 px wide starting at x0 = 100 puts time 120 at 120 /
    ''' 2 + 100 = 160. For a zero-width or zero-length clip, CInt throws, and the exception is
    ''' ignored.
    ''' </summary>
    Public Sub graph_EnsureVisible(ByVal index As Integer, ByVal time As Double)
        Dim clip As VideoClip = clip_by_index(index)

        If clip Is Nothing Then Exit Sub
        Try
            Dim y As Double = clip.y1
            Dim x As Double = time / ((clip.t1 - clip.t0) / (clip.x1 - clip.x0)) + clip.x0
            graph_panel.EnsureVisible(CInt(x), CInt(y))
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' y0 is the bottom and y1 the top of the drawing area. Intervals are laid out left to right
    ''' first, then each bus row is stacked downward and its clips are placed inside their
    ''' intervals. Progress is reported per clip as ic / nc.
    ''' </summary>
    Public Sub bus_clips_draw(ByVal gr As Graphics, ByVal x0 As Long, ByVal x1 As Long, _
                              ByVal y0 As Long, ByVal y1 As Long)
        Dim bus As BusVideos
        Dim clip As VideoClip
        Dim ic, nc As Integer
        ' clear the bitmap
        Dim y_off As Long = 4
        gr.FillRectangle(Brushes.Black, x0, y1, x1 - x0, y0 - y1)

        ' if the number of videos is zero don't try to draw anything
        If bus_clips.Count <= 0 Then Exit Sub

        ' sep is half of one bus's share of the height, and it becomes the height of that bus's
        ' clip bars.
        Dim sep As Long = (y0 - y1) / (2 * bus_clips.Count)
        Dim width As Long = x1 - x0
        Dim scale As Double = width / time_total
        Dim i0 As Long
        For i0 = 0 To UBound(time_intervals)
            ' "quanta" of pixels per second
            If i0 > 0 Then
                ' The real gap is scaled to pixels and capped at 2. At 1 px/s, a 30 s gap becomes
                ' 2 pixels; the assignment to Long rounds, so a gap under half a pixel becomes 0.
                width = (time_intervals(i0).t0 - time_intervals(i0 - 1).t1) * scale
                ' limit separation between time intervals to 2 pixels
                If width > 2 Then width = 2
                time_intervals(i0).x0 = time_intervals(i0 - 1).x1 + width
            Else
                ' first interval
                time_intervals(i0).x0 = x0
            End If
            time_intervals(i0).x1 = time_intervals(i0).x0 + _
                                    (time_intervals(i0).t1 - time_intervals(i0).t0) * scale
        Next

        ic = 0
        nc = bus_clips_total()
        For Each bus In bus_clips
            ' Leaves 14 pixels above each row. The row spans y1 to y1 + sep, and the next row
            ' starts 4 pixels below it (y_off).
            y1 += 14
            bus.y1 = y1
            bus.y0 = bus.y1 + sep
            Dim rect As gdi.RECT
            rect.Top = y1
            rect.Bottom = y0
            rect.Left = x0
            rect.Right = x1

            For Each clip In bus.clips
                Try
                    ' A clip is placed proportionally inside its interval: for an interval with t
                    ' 100 to 400 and x 50 to 350, the clip [200,300] gets x0 = 150 and x1 = 250. A
                    ' zero-length interval puts both ends at ti.x0. Errors are swallowed per clip,
                    ' so one bad clip does not stop the rest.
                    Dim ti As time_interval = time_intervals(clip.interval_index)
                    clip.x0 = ti.x0
                    clip.x1 = ti.x0

                    If ti.t1 > ti.t0 Then
                        clip.x0 += (clip.t0 - ti.t0) * (ti.x1 - ti.x0) / _
                                   (ti.t1 - ti.t0)
                        clip.x1 += (clip.t1 - ti.t0) * (ti.x1 - ti.x0) / _
                                   (ti.t1 - ti.t0)
                    End If
                    clip.y0 = bus.y0
                    clip.y1 = bus.y1
                    clip_draw(gr, clip)
                Catch ex As Exception
                End Try

                If prog.Cancelled Then Exit Sub
                ic += 1
                prog.setprogress(ic / nc, Nothing)
            Next
            y1 = bus.y0 + y_off

            If prog.Cancelled Then Exit Sub
        Next
    End Sub


    ''' <summary>
    ''' Per bus, the sensor list comes from the first clip and is reused for later clips of that
    ''' bus, so last_t1 and last_val carry state from one clip to the next. Each clip's database is
    ''' opened, drawn from and closed in turn.
    ''' </summary>
    Public Sub bus_clips_draw_sensors(ByVal gr As Graphics)
        Dim bus As BusVideos
        Dim clip As VideoClip
        Dim dbh As Long
        Dim i As Long
        Dim perr As String = ""

        For Each bus In bus_clips

            Dim sensors() As sensor = Nothing
            For Each clip In bus.clips
                If sensors Is Nothing Then sensors = clip.sensors.Clone()

                dbh = 0
                Try

                    dbh = ags_sqlite.ags_sqlite_open(clip.path_db, 0, perr)
                    ' A failed open (handle 0) jumps past the close to the next clip.
                    If dbh = 0 Then GoTo FINISHED

                    clip_draw_gps_speed(gr, clip, dbh)

                    For i = 0 To sensors.Length - 1

                        ' last_val is reset to 0 when no earlier clip set last_t1, or when the gap
                        ' from the previous clip's end exceeds clip_break_time. After a reset, the
                        ' first nonzero reading in this clip draws an icon again.
                        If sensors(i).last_t1 <= 0 Or clip.t0 - sensors(i).last_t1 > clip_break_time Then
                            sensors(i).last_val = 0
                        End If

                        If (sensors(i).display_bar) Then
                            ' last_val is passed ByRef, so the icon routine leaves it holding the
                            ' last value it read.
                            clip_draw_sensor_icons(gr, clip, dbh, CInt(i), _
                                                   sensors(i).last_val)
                        End If
                        sensors(i).last_t1 = clip.t1
                    Next
                Catch ex As Exception
                End Try

                If dbh <> 0 Then ags_sqlite.sqlite_close(CInt(dbh))
FINISHED:

            Next
        Next
    End Sub


    ''' <summary>
    ''' Fills the clip's box, including both edges (hence the +1), with a vertical gradient from
    ''' cyan at the top (y1) to dark blue at the bottom (y0).
    ''' </summary>
    Public Sub clip_draw(ByVal gr As Graphics, ByVal c As VideoClip)
        Dim brush As Brush
        Dim rgn As New System.Drawing.Rectangle(CInt(c.x0), CInt(c.y1), _
                     CInt(c.x1 - c.x0 + 1), CInt(c.y0 - c.y1 + 1))

        brush = New LinearGradientBrush( _
                        rgn, Color.Cyan, Color.DarkBlue _
                        , LinearGradientMode.Vertical)

        gr.FillRectangle(brush, rgn)
        brush.Dispose()

    End Sub

    ''' <summary>
    ''' Reads this sensor's time/value rows ordered by time and skips the first row. An icon is
    ''' drawn only where the value changes to a new nonzero value: with lastval 0, the values
    ''' 0,1,1,0,1 draw icons at the second and fifth rows. The icon is centred on the reading's x
    ''' and sits on the clip's bottom edge.
    ''' </summary>
    Public Sub clip_draw_sensor_icons(ByVal gr As Graphics, ByVal c As VideoClip, _
                                      ByVal dbh As Long, ByVal sensor_index As Integer _
                                      , ByRef lastval As Single)
        If sensor_ignore Then Exit Sub
        Dim img As Image = lstSensor.SmallImageList.Images(c.sensors(sensor_index).icon)
        Dim pt As Point
        Dim sql As String
        Dim perr As String
        ' Single quotes in the sensor name are doubled so the name stays inside the SQL string
        ' literal.
        sql = "select time, value from sensor where name='" & _
               Replace(c.sensors(sensor_index).name, "'", "''") & "'order by time"
        perr = New String(Chr(0), 4096)
        Dim tbl As String(,) = ags_sqlite.ags_sqlite_get_table(CInt(dbh), sql, perr)
        If tbl Is Nothing Then
            img.Dispose()
            Exit Sub
        End If

        Dim i As Integer
        Dim t As Double
        Dim v As Single

        For i = LBound(tbl, 1) + 1 To UBound(tbl, 1)
            t = CDbl(tbl(i, 0))
            v = CSng(tbl(i, 1))
            If v <> lastval And v <> 0 Then
                Try
                    pt.X = c.x0 + (t - c.t0) * (c.x1 - c.x0) / (c.t1 - c.t0) _
                            - img.Width / 2
                    pt.Y = c.y0 - img.Height
                    gr.DrawImage(img, pt)
                Catch ex As Exception
                End Try
            End If
            lastval = v
        Next
        img.Dispose()
    End Sub

    ''' <summary>
    ''' Plots speed_mph as a red line inside the clip box. Because use_data_range is False, the
    ''' range query is skipped and the scale is fixed at 0 to 90. At least two rows after the first
    ''' are required.
    ''' </summary>
    Public Sub clip_draw_gps_speed(ByVal gr As Graphics, ByVal c As VideoClip, _
                                   ByVal dbh As Long)
        ' Exits on a zero-length clip, which would otherwise divide by zero in the x mapping.
        If c.t0 = c.t1 Then Exit Sub
        Dim sql As String
        Dim perr As String = New String(Chr(0), 4096)

        Const use_data_range As Boolean = False

        ' default max and min
        Dim min As Single = 0
        Dim max As Single = 90

        If Not use_data_range Then
            GoTo SKIP_MIN_MAX
        End If

        Dim range_tbl As String(,)

        sql = "select min(value), max(value) from sensor where name='speed_mph'"
        perr = New String(Chr(0), 4096)
        range_tbl = ags_sqlite.ags_sqlite_get_table(CInt(dbh), sql, perr)

        If range_tbl Is Nothing Then
            Exit Sub
        End If

        If range_tbl(1, 0) = "" Then
            Exit Sub
        End If
        If range_tbl(1, 1) = "" Then
            Exit Sub
        End If

        min = CSng(range_tbl(1, 0))
        max = CSng(range_tbl(1, 1))

        If min > 0 Then min = 0
        If max < 90 Then max = 90


        If max > 90 Then max = (max + 10 - 1) / 10 * 10

SKIP_MIN_MAX:

        Dim tbl As String(,)

        sql = "select time, value from sensor where name='speed_mph'order by time"
        perr = New String(Chr(0), 4096)
        tbl = ags_sqlite.ags_sqlite_get_table(CInt(dbh), sql, perr)
        If tbl Is Nothing Then
            Exit Sub
        End If
        Dim count As Long = UBound(tbl, 1) - LBound(tbl, 1)
        If count < 2 Then
            Exit Sub
        End If

        Dim i As Integer
        Dim t As Double
        Dim v As Single

        ' count + 1 points: one per data row, plus one extra that carries the last value flat out
        ' to clip.x1.
        Dim pts(count) As Point
        Dim i_pts As Long = 0

        For i = LBound(tbl, 1) + 1 To UBound(tbl, 1)
            t = CDbl(tbl(i, 0))
            v = CSng(tbl(i, 1))
            pts(i_pts).X = CInt(c.x0 + (t - c.t0) * (c.x1 - c.x0) / (c.t1 - c.t0))
            ' Since y1 is above y0, higher speeds are drawn higher up. With y1 = 14, y0 = 54 and v
            ' = 45, y = 54 + 45 × (-40) / 90 = 34; speeds over 90 land above the row top.
            pts(i_pts).Y = CInt(c.y0 + (v - min) * (c.y1 - c.y0) / (max - min))
            i_pts += 1
        Next
        pts(i_pts).X = CInt(c.x1)
        pts(i_pts).Y = pts(i_pts - 1).Y
        i_pts += 1

        Dim path As New GraphicsPath
        path.StartFigure()
        path.AddLines(pts)
        gr.DrawPath(Pens.Red, path)
        path.AddLine(New Point(CInt(c.x1), CInt(c.y0)), New Point(CInt(c.x0), CInt(c.y0)))
        path.CloseFigure()
        path.Dispose()

    End Sub


    ''' <summary>
    ''' Reselecting the date already in m_sSelectedDate is ignored, so the list is not reloaded.
    ''' SetFileDateToControl also sets that field, so picking the current clip's date does nothing.
    ''' </summary>
    Private Sub MonthCalendar_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar.DateSelected
        ' retrieve the selected date
        If e Is Nothing Then Exit Sub

        Dim dt As DateTime = e.Start
        Dim strDate As String = dt.ToString("yyyyMMdd")
        If m_sSelectedDate = strDate Then Exit Sub
        m_sSelectedDate = strDate

        FilterList(strDate)

    End Sub


    ''' <summary>
    ''' Extracts year, month and day from the current clip's file name using the same two patterns
    ''' as CompareDates, stores them in yyyyMMdd form and moves the calendar. Without a match
    ''' nothing changes; digits that are not a valid date make the DateTime constructor throw here.
    ''' </summary>
    Private Sub SetFileDateToControl()
        Dim clip As VideoClip = clip_current
        If clip Is Nothing Then Exit Sub

        Static rgAvi As New System.Text.RegularExpressions.Regex("_(?<year>[0-9]{4})(?<month>[0-9]{2})(?<day>[0-9]{2})-[0-9]{6}_[a-z0-9]{1}[0-9]{3}n[0-9]{1}.*\.avi$", RegexOptions.IgnoreCase)
        Static rgTranAVI As New System.Text.RegularExpressions.Regex("-(?<year>[0-9]{4})(?<month>[0-9]{2})(?<day>[0-9]{2})-[0-9]{6}-[0-9]{2}\.avi$", RegexOptions.IgnoreCase)

        Dim matchAvi As System.Text.RegularExpressions.Match
        Dim nDay, nMonth, nYear As Integer
        Dim dt As System.DateTime

        matchAvi = rgAvi.Match(clip.path(-1))
        If Not matchAvi.Success Then
            matchAvi = rgTranAVI.Match(clip.path(-1))
        End If


        If matchAvi.Success Then
            nYear = Integer.Parse(matchAvi.Groups("year").Value)
            nMonth = Integer.Parse(matchAvi.Groups("month").Value)
            nDay = Integer.Parse(matchAvi.Groups("day").Value)

            m_sSelectedDate = matchAvi.Groups("year").Value & _
                matchAvi.Groups("month").Value & matchAvi.Groups("day").Value

            dt = New DateTime(nYear, nMonth, nDay)

            MonthCalendar.SetDate(dt)

        End If

    End Sub


    Private Sub ClearClipList()
        lstFiles.Items.Clear()
        ' The sorter is removed so items added later are not reordered by the previous comparer.
        lstFiles.ListViewItemSorter = Nothing
    End Sub

    Private Sub ClearSensorList()
        lstSensor.Items.Clear()
        lstSensor.ListViewItemSorter = Nothing
    End Sub


    ''' <summary>
    ''' Reads "Last View" under HKEY_CURRENT_USER. A missing value gives CInt(Nothing) = 0, and a
    ''' missing key makes rk Nothing; the resulting exception is caught and also gives 0.
    ''' </summary>
    Private Function GetLastViewKey() As Integer
        Dim nView As Integer
        Dim sPath As String

        sPath = registry_key()

        Try

            Dim rk As RegistryKey
            rk = Registry.CurrentUser.OpenSubKey(sPath, True)
            nView = CInt(rk.GetValue("Last View"))
            rk.Close()

        Catch e As Exception

            nView = 0

        End Try

        Return nView
    End Function

    ''' <summary>
    ''' OpenSubKey does not create the key, so if it is absent the write fails and the exception is
    ''' silently ignored.
    ''' </summary>
    Private Sub SetLastViewKey(ByVal view As Integer)
        Dim sPath As String

        sPath = registry_key()

        Try

            Dim rk As RegistryKey

            rk = Registry.CurrentUser.OpenSubKey(sPath, True)
            rk.SetValue("Last View", view)
            rk.Close()

        Catch e As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The calendar is only shown in by-date view; SetViewByDate shows it again.
    ''' </summary>
    Private Sub SetViewAll()
        MonthCalendar.Visible = False
    End Sub

    Private Sub SetViewByDate()
        MonthCalendar.Visible = True
    End Sub

    ''' <summary>
    ''' On any failure nView keeps its default of 0.
    ''' </summary>
    Private Function GetGPSWindowKey() As Integer
        Dim nView As Integer
        Dim sPath As String

        sPath = registry_key()

        Try

            Dim rk As RegistryKey
            rk = Registry.CurrentUser.OpenSubKey(sPath, True)
            nView = CInt(rk.GetValue("GPS Map Display"))
            rk.Close()

        Catch e As Exception

        End Try


        Return nView
    End Function

    ''' <summary>
    ''' A missing value gives CBool(Nothing) = False; a missing key is caught and also leaves False.
    ''' </summary>
    Private Function GetVehicleLocatorKey() As Boolean
        Dim bShow As Boolean
        Dim sPath As String

        sPath = registry_key()

        Try

            Dim rk As RegistryKey

            rk = Registry.CurrentUser.OpenSubKey(sPath, True)
            bShow = CBool(rk.GetValue("Display Vehicle Locator"))
            rk.Close()

        Catch e As Exception

        End Try

        Return bShow
    End Function

    ''' <summary>
    ''' The current m_bShowVehicleLocator is written as the registry value. A non-integer value is
    ''' stored as its text ("True"/"False"), which CBool reads back in GetVehicleLocatorKey.
    ''' </summary>
    Private Sub SetVehicleLocatorKey()
        Dim sPath As String

        sPath = registry_key()

        Try

            Dim rk As RegistryKey

            rk = Registry.CurrentUser.OpenSubKey(sPath, True)
            rk.SetValue("Display Vehicle Locator", m_bShowVehicleLocator)
            rk.Close()

        Catch e As Exception

        End Try

    End Sub

End Class
