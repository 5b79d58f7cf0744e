' Loads one recording, which may span several per-camera AVI files in a folder, together with a
' sensor database that sits beside it or is extracted from it. load runs parse_path on the chosen
' file to learn its naming convention, bus id, camera and start time. It then gathers the sibling
' files of the same recording into path_list, indexed by camera, and locates or builds the sensor
' database. From that database it reads the alarm count, the record_start/record_stop times and
' the time zone. clip_basename, current_camera and path read the entry at default_path_index back,
' clip_db and fixup_duration write record markers into a database, and CompareT0 orders clips by
' t0.
Imports System.Text.RegularExpressions
Imports System.IO

Imports AxGLPlayerCtlLib

Public Class VideoClip
    ''' <summary>
    ''' Codes that parse_path writes into its namingConvention argument and that load, clip_basename
    ''' and current_camera branch on; NAMING_UNDEFINED also covers names that fit no pattern.
    ''' </summary>
    Public Const NAMING_UNDEFINED = 0
    Public Const NAMING_CAMERA_FIRST = 1
    Public Const NAMING_CAMERA_LAST = 2
    Public Const NAMING_CAMERA_FIRST_SHORT = 3
    Public Const NAMING_CAMERA_LAST_SHORT = 4

    Public Const CLIP_TIMESTAMP_RANGE = 5 'time range allowed around clip timestamp

    ''' <summary>
    ''' Folder of the opened file, set by load; sibling cameras and sidecar files are searched
    ''' there.
    ''' </summary>
    Public path_dir As String
    ''' <summary>
    ''' Sensor database in use. It is empty when none was found, when extraction failed or when
    ''' reading it reported an error. Both sql_select and clip_db depend on it.
    ''' </summary>
    Public path_db As String
    ''' <summary>
    ''' Subtitle sidecar next to a camera-last file, or empty when none exists.
    ''' </summary>
    Public path_smi As String
    Public busid As String

    Public camera As Integer

    Public alarm_count As Long

    Public t As Double
    ''' <summary>
    ''' Recording start and stop in seconds. load takes them from the record markers in the
    ''' database, or falls back to the file name's time with t1 one second later.
    ''' </summary>
    Public t0 As Double
    Public t1 As Double

    Public x0 As Long
    Public x1 As Long
    Public y0 As Long
    Public y1 As Long

    Public playlist_index As Long
    Public interval_index As Long

    Public file_size As Long

    ''' <summary>
    ''' During load this is indexed by camera number, so camera 3 lands in slot 3. It is then
    ''' compacted so that only non-empty paths remain, in camera order.
    ''' </summary>
    Public path_list() As String
    Public main_form As main_form

    ''' <summary>
    ''' Index into path_list used by path(), clip_basename and current_camera; path() falls back to
    ''' 0 when it is out of range.
    ''' </summary>
    Public default_path_index As Integer

    Protected dbh As Integer 'an sqlite handle

    ''' <summary>
    ''' Set by load when an offset came from the database, from the file-name estimate or from
    ''' main_form.timezone_guess; timezone_offset applies m_timezone_offset only while this is True.
    ''' </summary>
    Public have_timezone_offset As Boolean = False

    Public m_timezone_offset As Long
    Public m_timezone_label As String

    Public m_polyLines As Microsoft.VisualBasic.Collection

    Public m_colour As Integer

    Public m_locator As Coordinate

    Structure sensor_marker
        Dim coord As Coordinate
        Dim sensorName As Integer
    End Structure

    ''' <summary>
    ''' Filled by load from main_form.sensor_template, or forced to three entries named "1" to "3"
    ''' for an extracted temporary database; sensor_index searches it by name.
    ''' </summary>
    Public sensors() As sensor
    Public m_nCoords As Integer = 0
    Public m_markerCoord() As sensor_marker

    ''' <summary>
    ''' Starts path_list and sensors with one slot each, so path() and path_count work before load.
    ''' clip_name passes Nothing for main_form, and only load uses it.
    ''' </summary>
    Public Sub New(ByVal main_form As main_form)
        ReDim path_list(0)
        Me.main_form = main_form

        m_polyLines = New Microsoft.VisualBasic.Collection()
        m_locator = New Coordinate(0, 0)

        ReDim sensors(0)
    End Sub

    Public Function timezone_label() As String
        Return m_timezone_label
    End Function

    ''' <summary>
    ''' Shifts a time by the stored offset when one is known; for example t=1000 with an offset of
    ''' 3600 gives 4600, and without an offset t is returned unchanged.
    ''' </summary>
    Public Function timezone_offset(ByVal t As Double) As Double
        If have_timezone_offset Then t += m_timezone_offset
        Return t
    End Function

    ''' <summary>
    ''' Opens path_db for this one query and closes it again, leaving dbh at 0. If the open fails,
    ''' the result is an empty 0-by-0 array, and any error text from the open or the query comes
    ''' back in errstr.
    ''' </summary>
    Public Function sql_select(ByVal sql As String, _
                               ByRef errstr As String) As Array
        Dim result(,) As String = New String(-1, -1) {}
        dbh = ags_sqlite_open(path_db, 0, errstr)
        If dbh <> 0 Then
            result = ags_sqlite_get_table(dbh, sql, errstr)
            sqlite_close(dbh)
            dbh = 0
        End If
        Return result
    End Function

    ''' <summary>
    ''' Parses the stored path at nIndex; an index outside path_list raises an error.
    ''' </summary>
    Public Function parse_path(ByVal nIndex As Integer, ByRef namingConvention As Integer) As Match
        Return (parse_path(path_list(nIndex), namingConvention))
    End Function

    ''' <summary>
    ''' Tries the patterns from most to least specific, and the order matters. The short patterns
    ''' re_avi_1 and re_avi_0 would also accept the long camera-first and camera-last names, so
    ''' those must be tested first. Every pattern needs a / or \ before the file name. The Static
    ''' regexes are built once and shared by all calls.
    ''' </summary>
    Public Function parse_path(ByVal sPath As String, ByRef namingConvention As Integer) As Match
        Static re_avi_4 As New Regex(".*[/\\](?<camera>[0-9]{1,2})_(?<year>[0-9]{4})(?<month>[0-9]{2})(?<day>[0-9]{2})-(?<hour>[0-9]{2})(?<minute>[0-9]{2})(?<second>[0-9]{2})_(?<config>[a-z0-9]{1}[0-9]{3}n[0-9]{1})_?(?<busid>.*)?\.avi$", RegexOptions.IgnoreCase)

        Static re_avi_3 As New Regex(".*[/\\](?<camera>[0-9]{1,2})_(?<year>[0-9]{4})(?<month>[0-9]{2})(?<day>[0-9]{2})-(?<hour>[0-9]{2})(?<minute>[0-9]{2})(?<second>[0-9]{2})_(?<config>[a-z0-9]{1}[0-9]{3}n)_?(?<busid>.*)?\.avi$", RegexOptions.IgnoreCase)

        Static re_avi_2 As New Regex(".*[/\\](?<busid>.*)-(?<year>[0-9]{4})(?<month>[0-9]{2})(?<day>[0-9]{2})-(?<hour>[0-9]{2})(?<minute>[0-9]{2})(?<second>[0-9]{2})-(?<camera>[0-9]{2})\.avi$", RegexOptions.IgnoreCase)

        Static re_avi_1 As New Regex(".*[/\\](?<camera>[0-9]{1,2})_(?<busid>.*)\.avi$", RegexOptions.IgnoreCase)

        Static re_avi_0 As New Regex(".*[/\\](?<busid>.*)-(?<camera>[0-9]{2})\.avi$", RegexOptions.IgnoreCase)

        Dim m As Match

        ' Long camera-first name: camera, date-time and a config ending in "n" plus a digit, then
        ' an optional bus id, for example 3_YYYYMMDD-HHMMSS_a123n4_B7.avi.
        m = re_avi_4.Match(sPath)
        If m.Success Then
            namingConvention = VideoClip.NAMING_CAMERA_FIRST

        Else
            ' Long camera-last name: bus id, date-time, then a two-digit camera, for example
            ' B7-YYYYMMDD-HHMMSS-02.avi.
            m = re_avi_2.Match(sPath)
            If m.Success Then
                namingConvention = VideoClip.NAMING_CAMERA_LAST
            Else
                ' A name whose config ends at "n" with no digit is reported as NAMING_UNDEFINED.
                ' The returned Match is re_avi_4's, which has already failed on this path, so
                ' callers see Success False.
                m = re_avi_3.Match(sPath)
                If m.Success Then
                    namingConvention = VideoClip.NAMING_UNDEFINED
                    m = re_avi_4.Match(sPath)
                Else
                    ' Short forms that carry no time: 3_B7.avi gives camera-first short, and
                    ' B7-02.avi gives camera-last short.
                    m = re_avi_1.Match(sPath)
                    If m.Success Then
                        namingConvention = VideoClip.NAMING_CAMERA_FIRST_SHORT
                    Else
                        m = re_avi_0.Match(sPath)
                        If m.Success Then
                            namingConvention = VideoClip.NAMING_CAMERA_LAST_SHORT
                        Else
                            namingConvention = VideoClip.NAMING_UNDEFINED
                        End If
                    End If
                End If
            End If
        End If
        Return m
    End Function

    ''' <summary>
    ''' Rebuilds a file base name in the same convention as the default path, stamping t0 shifted by
    ''' the time-zone offset. For camera "3", config "a123n4" and busid "B7" the camera-first form
    ''' is 3_YYYYMMDD-HHMMSS_a123n4_B7. Any exception is swallowed, and the result is then whatever
    ''' basename held, possibly "".
    ''' </summary>
    Public Function clip_basename(ByVal t0 As Double) As String
        Dim basename As String = ""
        Try
            Dim path As String
            Dim m As Match
            Dim namingConvention As Integer

            path = path_list(default_path_index)
            namingConvention = VideoClip.NAMING_UNDEFINED
            m = parse_path(path, namingConvention)

            Select Case namingConvention
                Case VideoClip.NAMING_CAMERA_FIRST
                    basename = m.Groups("camera").Value _
                    & strftime_t("_%Y%m%d-%H%M%S", timezone_offset(t0)) _
                    & "_" _
                    & m.Groups("config").Value
                    If busid <> "" Then
                        basename = basename & "_" & busid
                    End If
                Case VideoClip.NAMING_CAMERA_LAST
                    basename = _
                    busid _
                    & strftime_t("-%Y%m%d-%H%M%S", timezone_offset(t0)) _
                    & "-" _
                    & m.Groups("camera").Value
                Case VideoClip.NAMING_CAMERA_FIRST_SHORT
                    ' Short conventions include a timestamp only once an offset is known;
                    ' otherwise the name is just the camera and bus id, as in 3_B7.
                    If have_timezone_offset Then
                        basename = m.Groups("camera").Value _
                        & strftime_t("_%Y%m%d-%H%M%S", timezone_offset(t0))
                        If busid <> "" Then
                            basename = basename & "_" & busid
                        End If
                    Else
                        basename = m.Groups("camera").Value & "_" & busid
                    End If
                Case VideoClip.NAMING_CAMERA_LAST_SHORT
                    If have_timezone_offset Then
                        basename = busid & strftime_t("-%Y%m%d-%H%M%S", timezone_offset(t0)) & "-" & m.Groups("camera").Value
                    Else
                        basename = busid & "-" & m.Groups("camera").Value
                    End If
                ' Unparsed paths, including an empty one, yield the bus id, with a timestamp added
                ' only when an offset is known.
                Case Else
                    If have_timezone_offset Then
                        basename = busid & strftime_t("-%Y%m%d-%H%M%S", timezone_offset(t0))
                    Else
                        basename = busid
                    End If
            End Select
        Catch ex As Exception
        End Try
        Return basename
    End Function

    ''' <summary>
    ''' Camera number taken from the default path's name, with the digit string converted to
    ''' Integer; it is 0 for unparsed names or on any error.
    ''' </summary>
    Public Function current_camera() As Integer
        Dim camera As Integer
        Try
            Dim path As String
            Dim m As Match
            Dim namingConvention As Integer

            path = path_list(default_path_index)
            namingConvention = VideoClip.NAMING_UNDEFINED
            m = parse_path(path, namingConvention)

            Select Case namingConvention
                Case VideoClip.NAMING_CAMERA_FIRST, _
                     VideoClip.NAMING_CAMERA_LAST, _
                     VideoClip.NAMING_CAMERA_FIRST_SHORT, _
                     VideoClip.NAMING_CAMERA_LAST_SHORT
                    camera = m.Groups("camera").Value
                Case Else
                    camera = 0
            End Select
        Catch ex As Exception
            camera = 0
        End Try
        Return camera
    End Function

    ''' <summary>
    ''' Builds a throwaway clip whose only path is "". parse_path fails on "", and a new clip has no
    ''' time-zone offset, so the Case Else branch returns just busid &amp; ".avi" and t0 is not
    ''' used.
    ''' </summary>
    Public Shared Function clip_name(ByVal busid As String, ByVal t0 As Double) As String
        Dim clip As New VideoClip(Nothing)
        clip.busid = busid
        clip.path_list(0) = ""
        Return clip.clip_basename(t0) & ".avi"
    End Function

    Public Shared Function clip_subclip(ByVal path As String, _
                              ByVal t0 As Double, _
                              ByVal t1 As Double) As Boolean

        Return True
    End Function

    ''' <summary>
    ''' Builds a directory wildcard for camera-first files whose time lies within
    ''' CLIP_TIMESTAMP_RANGE seconds of t0, which the caller treats as UTC. Both ends of the window
    ''' are broken down with gmtime_libc, and date-time fields are copied while they agree, most
    ''' significant first. At the first field that differs, a wildcard replaces the rest. For
    ''' example, if t0-5 and t0+5 differ only in seconds, the result is *_YYYYMMDD-HHMM*_*n*_B7.avi.
    ''' Files that match are checked against the exact window again in load.
    ''' </summary>
    Public Function MatchesClipName(ByVal namingConvention As Integer, ByVal t0 As Double, ByVal busid As String, ByVal ext As String) As String
        Dim clipName As String

        ' The leading "*_" stands for any camera number.
        clipName = "*_"
        Dim tm_left, tm_right As struct_tm
        gmtime_libc(t0 - CLIP_TIMESTAMP_RANGE, tm_left)
        gmtime_libc(t0 + CLIP_TIMESTAMP_RANGE, tm_right)

        ' A year change forces "*-*" so that the literal "-" between date and time is still
        ' matched.
        If 0 <> tm_right.tm_year - tm_left.tm_year Then
            clipName = clipName & "*-*"
        Else
            clipName = clipName & (1900 + tm_left.tm_year)
            If 0 <> tm_right.tm_mon - tm_left.tm_mon Then
                clipName = clipName & "*-*"
            Else
                clipName = clipName & (tm_left.tm_mon + 1).ToString("D2")
                If 0 <> tm_right.tm_mday - tm_left.tm_mday Then
                    clipName = clipName & "*-*"
                Else
                    clipName = clipName & tm_left.tm_mday.ToString("D2") & "-"
                    If 0 <> tm_right.tm_hour - tm_left.tm_hour Then
                        clipName = clipName & "*"
                    Else
                        clipName = clipName & tm_left.tm_hour.ToString("D2")
                        If 0 <> tm_right.tm_min - tm_left.tm_min Then
                            clipName = clipName & "*"
                        Else
                            clipName = clipName & tm_left.tm_min.ToString("D2")
                            If 0 <> tm_right.tm_sec - tm_left.tm_sec Then
                                clipName = clipName & "*"
                            Else
                                clipName = clipName & tm_left.tm_sec.ToString("D2")
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' "*n*" matches the config field, which always contains "n", together with anything after
        ' it.
        clipName = clipName & "_" & "*n" & "*"
        If busid <> "" Then
            clipName = clipName & "_" & busid
        End If
        clipName = clipName & ext
        Return clipName
    End Function

    ''' <summary>
    ''' Returns True when the video opened, and also when it opened but the sensor database gave an
    ''' error, in which case path_db ends up empty. Returns False when the path is already in loaded
    ''' or the file could not be opened. Errors are shown through main_form.ErrMsg instead of being
    ''' thrown. The cleanup after the Try closes the database handle and settles the time zone, and
    ''' it runs on every path except the early return for an already loaded file.
    ''' </summary>
    Public Function load(ByVal path As String, _
                         Optional ByVal loaded As Microsoft.VisualBasic.Collection = Nothing) As Boolean

        Dim secs As String
        Dim fixup_active As Boolean
        Dim bg As String
        Dim query As String

        Dim busid_pattern As String = ""
        Dim stamp_ok As Boolean = False
        Dim sql As String = ""
        Dim timezone_offset_loaded As Boolean = False
        Dim t0_ok As Boolean = False
        Dim stamp_t As Long = 0

        Dim g As struct_tm
        Dim stamp_tm As struct_tm

        Dim d As Integer
        ' Local handle that shadows the dbh field; it is closed after the Try, and sql carries any
        ' error text from its calls.
        Dim dbh As Long = 0
        load = False
        Dim defaultNamingConvention As Integer = NAMING_UNDEFINED
        ' The name is parsed before GetFullPath. A bare relative file name with no separator
        ' therefore matches no pattern and falls to the Case Else handling.
        Dim m As Match = parse_path(path, defaultNamingConvention)
        Try
            path = System.IO.Path.GetFullPath(path)
            ' loaded is keyed by full path. Collection.Item throws for a missing key, and the
            ' empty Catch treats that as not yet loaded.
            If Not loaded Is Nothing Then
                Try
                    Dim pathLoaded As Boolean
                    pathLoaded = loaded.Item(path)
                    If pathLoaded Then
                        load = False
                        Exit Function
                    End If
                Catch ex As Exception
                End Try
            End If

            ReDim path_list(0)
            path_list(0) = path

            path_dir = System.IO.Path.GetDirectoryName(path)
            ' ext_0 and camera_0 are 1-based positions of the last "." and of the last separator before
            ' it. The 0-based Substring(camera_0, ext_0 - camera_0 - 1) is therefore the bare file
            ' name: for "C:\v\abc.avi", the positions 5 and 9 give "abc".
            Dim ext_0 As Integer = InStrRev(path, ".")
            Dim camera_0 As Integer = InStrRev(path, System.IO.Path.DirectorySeparatorChar, ext_0)
            Dim dir As DirectoryInfo = _
                My.Computer.FileSystem.GetDirectoryInfo(path_dir)

            Dim year As Integer
            Dim mon As Integer
            Dim mday As Integer
            Dim hr As Integer
            Dim minute As Integer
            Dim sec As Integer

            Select Case defaultNamingConvention
                Case VideoClip.NAMING_CAMERA_FIRST, VideoClip.NAMING_CAMERA_LAST
                    ' The year..second groups are all digits, so the implicit conversions to
                    ' Integer below cannot fail on a matched name.
                    busid = m.Groups("busid").Value

                    year = m.Groups("year").Value
                    mon = m.Groups("month").Value
                    mday = m.Groups("day").Value
                    hr = m.Groups("hour").Value
                    minute = m.Groups("minute").Value
                    sec = m.Groups("second").Value

                    ' The file name's clock is read two ways. g goes through mktime_libc as this
                    ' machine's local time (t0, stamp_t), and stamp_tm goes with DST off through
                    ' mkgmtime_libc as UTC. Only the UTC reading is compared with other files;
                    ' stamp_t feeds the time zone estimate further down.
                    tm_pack(g, sec, minute, hr, mday, mon, year)

                    t0 = mktime_libc(g)
                    stamp_t = t0
                    stamp_ok = True

                    tm_pack(stamp_tm, sec, minute, hr, mday, mon, year)
                    stamp_tm.tm_isdst = 0

                Case VideoClip.NAMING_CAMERA_FIRST_SHORT, VideoClip.NAMING_CAMERA_LAST_SHORT
                    busid = m.Groups("busid").Value

                Case Else
                    ' For unparsed names the bus id is the bare file name, as described in the
                    ' comment above ext_0.
                    busid = path.Substring(camera_0, ext_0 - camera_0 - 1)
            End Select

            ' Me.path resolves through path() to path_list(0), the full path just stored, so this
            ' key matches the one looked up above.
            If Not loaded Is Nothing Then loaded.Add(True, Me.path)

            'parse        files       load
            '-----        -----       ----
            '01_str.avi   01*.avi     * 

            Dim fm As FileInfo
            Dim file_match As Match
            Dim files() As FileInfo
            Dim naming_convention As Integer

            Select Case defaultNamingConvention
                Case VideoClip.NAMING_CAMERA_FIRST  'typical loader avis
                    Dim t2 As Double

                    Dim t2_left, t2_rite As Double
                    ' UTC reading of the file-name clock; it is the centre of the match window and
                    ' is also the time passed to MatchesClipName.
                    Dim t0f As Long = mkgmtime_libc(stamp_tm)

                    busid_pattern = MatchesClipName( _
                        defaultNamingConvention, _
                        t0f, _
                        busid, path.Substring(ext_0 - 1))

                    'look for other avis on the same loader
                    files = dir.GetFiles(busid_pattern)
                    If files.Length > 0 Then
                        'reset path_list
                        path_list(0) = ""
                        Dim candidate_tm As struct_tm

                        t2_left = t0f - CLIP_TIMESTAMP_RANGE
                        t2_rite = t0f + CLIP_TIMESTAMP_RANGE
                        ' Files must parse with the same convention and lie within
                        ' ±CLIP_TIMESTAMP_RANGE seconds of t0f. With a range of 5 and t0f=1000, a
                        ' camera file stamped 1004 joins and one stamped 1006 does not.
                        For Each fm In files

                            file_match = parse_path(fm.FullName, naming_convention)

                            If file_match.Success And naming_convention = defaultNamingConvention Then
                                year = file_match.Groups("year").Value
                                mon = file_match.Groups("month").Value
                                mday = file_match.Groups("day").Value
                                hr = file_match.Groups("hour").Value
                                minute = file_match.Groups("minute").Value
                                sec = file_match.Groups("second").Value

                                tm_pack(candidate_tm, sec, minute, hr, mday, mon, year)
                                candidate_tm.tm_isdst = 0

                                t2 = mkgmtime_libc(candidate_tm)
                                If t2 >= t2_left And t2 <= t2_rite Then
                                    'this loader t0 matches
                                    Dim camera_index As Int64
                                    camera_index = file_match.Groups("camera").Value
                                    ' ReDim Preserve grows the array to reach the camera slot, and
                                    ' the gaps stay Nothing until the compaction below removes
                                    ' them. loaded.Add is wrapped because a path may already be a
                                    ' key.
                                    If camera_index > UBound(path_list) Then
                                        ReDim Preserve path_list(camera_index)
                                    End If
                                    path_list(camera_index) = fm.FullName
                                    If Not loaded Is Nothing Then
                                        Try
                                            loaded.Add(True, fm.FullName)
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If
                            End If
                        Next
                    End If

                Case VideoClip.NAMING_CAMERA_FIRST_SHORT
                    ' Short camera-first files carry no time, so every camera with the same bus id
                    ' is taken, for example *_B7.avi.
                    busid_pattern = "*"
                    If busid <> "" Then busid_pattern = busid_pattern & "_" & busid
                    busid_pattern = busid_pattern & path.Substring(ext_0 - 1)

                    'look for other avis on the same loader
                    files = dir.GetFiles(busid_pattern)

                    'reset path_list
                    If files.Length > 0 Then
                        path_list(0) = ""
                        For Each fm In files
                            file_match = parse_path(fm.FullName, naming_convention)
                            If file_match.Success And naming_convention = defaultNamingConvention Then
                                Dim camera_index As Int64
                                camera_index = file_match.Groups("camera").Value
                                If camera_index > UBound(path_list) Then
                                    ReDim Preserve path_list(camera_index)
                                End If
                                path_list(camera_index) = fm.FullName
                                If Not loaded Is Nothing Then
                                    Try
                                        loaded.Add(True, fm.FullName)
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                        Next
                    End If

                Case VideoClip.NAMING_CAMERA_LAST, VideoClip.NAMING_CAMERA_LAST_SHORT

                    ' The text between the last separator and the last dash before the extension
                    ' is the prefix shared by all cameras. For C:\v\B7-02.avi, camera_0=5 and
                    ' dash=8 give "B7", and the pattern becomes B7-*.avi*.
                    Dim dash As Long = InStrRev(path, "-", ext_0)
                    If (dash > 0) And (dash > camera_0) Then
                        busid_pattern = path.Substring(camera_0, dash - camera_0 - 1) _
                        & "-*" _
                        & path.Substring(ext_0 - 1) & "*"

                        ' The trailing "*" in the pattern also lists .avi.fixup companions. Those
                        ' fail parse_path, and the ElseIf below turns them into fixup_active.
                        files = dir.GetFiles(busid_pattern)
                        'camera match only workaround
                        'time match will not work for old files

                        'reset path_list
                        If files.Length > 0 Then
                            path_list(0) = ""
                            For Each fm In files
                                file_match = parse_path(fm.FullName, naming_convention)
                                If file_match.Success And naming_convention = defaultNamingConvention Then
                                    Dim camera_index As Int64
                                    camera_index = file_match.Groups("camera").ToString
                                    If camera_index > UBound(path_list) Then
                                        ReDim Preserve path_list(camera_index)
                                    End If
                                    path_list(camera_index) = fm.FullName
                                    If Not loaded Is Nothing Then
                                        Try
                                            loaded.Add(True, fm.FullName)
                                        Catch ex As Exception
                                        End Try
                                    End If
                                ElseIf Mid(fm.FullName, InStrRev(fm.FullName, ".")) = ".fixup" Then
                                    fixup_active = True
                                End If
                            Next

                        End If
                    End If
                ' Keeps the opened file in slot 0 and moves any other distinct, non-empty entries
                ' down. path_list was reset to one element above, so the loop body does not run
                ' here.
                Case Else
                    path_list(0) = path
                    Dim d0 As Long = 1
                    For d = 1 To UBound(path_list)
                        If path_list(d) = path Or path_list(d) = "" Then
                            'exclude live input unless suitable
                        Else
                            path_list(d0) = path_list(d)
                            d0 = d0 + 1
                        End If
                    Next
                    ReDim Preserve path_list(d0 - 1)
            End Select

            Dim n As Long
            Dim s As String
            Dim u() As String

            ' Compacts path_list into u. VB compares a Nothing string as equal to "", so both
            ' unfilled camera slots and cleared slots are skipped. For example, slots ("", cam1,
            ' Nothing, cam3) become (cam1, cam3).
            ReDim u(-1)
            n = 0

            For Each s In path_list
                If s <> "" Then
                    ReDim Preserve u(n)
                    u(n) = s
                    n = n + 1
                End If
            Next
            path_list = u

            ' Raised after path_list is rebuilt, with sql still empty, so the Catch reports it as
            ' an error opening the video and load returns False.
            If fixup_active Then
                Throw New Exception("The video file is currently being recorded.")
            End If

            ' Opening the file for reading also fails here, through the Catch, when the opened
            ' file cannot be read.
            Dim avifile As New FileStream(path, FileMode.Open, _
                                          FileAccess.Read, FileShare.Read)
            file_size = avifile.Length
            avifile.Close()

            'database
            'load from avi exe input
            'dig out the sensor.db
            Select Case defaultNamingConvention
                Case VideoClip.NAMING_CAMERA_FIRST, VideoClip.NAMING_CAMERA_FIRST_SHORT

                    ' Sensor data for camera-first files lives inside the video. It is extracted
                    ' into a fresh temporary database, and on failure the temporary file is
                    ' deleted and path_db is cleared.
                    If Not main_form.sensor_ignore Then
                        path_db = System.IO.Path.GetTempFileName
                        If Not (db_create(path_db) AndAlso _
                           main_form.ExtractTo(path, path_db)) Then
                            kill_catch(path_db)
                            path_db = ""
                        End If
                    End If

                Case VideoClip.NAMING_CAMERA_LAST, VideoClip.NAMING_CAMERA_LAST_SHORT
                    ' The .smi search looks first for the same base name, then for the camera "00"
                    ' name, so B7-...-02.avi falls back to B7-...-00.smi. If the second Replace
                    ' changed nothing, the result equals path and is discarded.
                    path_smi = Regex.Replace(path, "\.\w+$", ".smi")
                    If Not File.Exists(path_smi) Then
                        path_smi = Regex.Replace(path, "-\d\d\.\w+$", "-00.smi")
                        If (path_smi = path) Or (Not File.Exists(path_smi)) Then
                            path_smi = ""
                        End If
                    End If

                    ' The database is looked for next to the video as <base>.db. Failing that, the
                    ' first <prefix>-*.db in the folder is taken, using the same prefix rule as
                    ' the sibling search.
                    path_db = path
                    If ext_0 > 0 Then
                        path_db = Left(path_db, ext_0 - 1) & ".db"
                    End If
                    If Not File.Exists(path_db) Then
                        path_db = ""

                        Dim dash As Long = InStrRev(path, "-", ext_0)
                        If (dash > 0) And (dash > camera_0) Then
                            Dim f() As FileInfo
                            f = dir.GetFiles(path.Substring(camera_0, dash - camera_0 - 1) & "-*.db")
                            If f.Length <> 0 Then
                                path_db = f(0).FullName
                            End If
                        End If
                    End If

                Case Else
                    path_smi = Regex.Replace(path, "\.\w+$", ".smi")
                    If Not File.Exists(path_smi) Then
                        path_smi = ""
                    End If

                    ' Any other name uses a same-named .db when one exists, and otherwise extracts
                    ' one from the video unless sensors are being ignored.
                    path_db = Regex.Replace(path, "\.\w+$", ".db")
                    If Not File.Exists(path_db) Then
                        If main_form.sensor_ignore Then
                            path_db = ""
                        Else
                            path_db = System.IO.Path.GetTempFileName
                            If Not (db_create(path_db) AndAlso _
                               main_form.ExtractTo(path, path_db)) Then
                                kill_catch(path_db)
                                path_db = ""
                            End If
                        End If
                    End If
            End Select


            ' Cleared so that only an offset read from this database, or estimated below, counts
            ' for this load.
            m_timezone_offset = 0
            have_timezone_offset = False

            ' File.Exists is False for an empty path, so a database that was never found or failed
            ' extraction falls through with path_db "" and t0_ok False.
            If Not File.Exists(path_db) Then
                path_db = ""
            Else
                dbh = ags_sqlite_open(path_db, 0, sql)
                ' A failed open with no error text still produces a message, so the Throw reaches
                ' the Catch with sql set. load then reports a sensor error but still returns True.
                If dbh = 0 And sql = "" Then
                    sql = "Failed to open Sensor Database"
                End If
                If sql <> "" Then
                    Throw New Exception(sql)
                End If

                alarm_count = 0

                If Not main_form.sensor_ignore Then

                    sensors = main_form.sensor_template.Clone

                    Dim sensorType As Integer
                    ' GetTempFileName yields a .tmp name, so this branch means the database was
                    ' extracted from the video. Such databases use pin 1 and three sensors named
                    ' "1" to "3"; otherwise the pin comes from the product flags.
                    If (".tmp" = System.IO.Path.GetExtension(path_db)) Then
                        'test a non sql avi file 
                        'for players that are not tracker aware
                        ReDim Preserve sensors(2)
                        sensors(0).name = "1"
                        sensors(1).name = "2"
                        sensors(2).name = "3"
                        sensorType = 1
                    ElseIf (main_form.product_flag("sensor-1to8")) Then
                        sensorType = 4
                    ElseIf (main_form.product_flag("sensor-1to5")) Then
                        sensorType = 26
                    ElseIf (main_form.product_flag("sensor-bus")) Then
                        sensorType = 5
                    Else
                        sensorType = 3
                    End If

                    query = "select count(*) from sensor where (pin=" & CStr(sensorType) & ") and value=1"
                    Dim table(,) As String = ags_sqlite_get_table(dbh, query, sql)
                    If table Is Nothing And sql = "" Then
                        sql = "Failed to read Sensor Database"
                    End If
                    If sql <> "" Then
                        Throw New Exception(sql)
                    End If
                    Try
                        ' Results are read from row 1 onward, as in the other queries here, and a
                        ' missing row leaves the count at 0.
                        alarm_count = table(1, 0)
                    Catch ex As Exception
                        alarm_count = 0
                    End Try
                End If

                ' The recording span is the earliest to latest record marker. A missing row leaves
                ' t0_ok False, and a non-positive span is widened to one second, so later
                ' divisions by t1-t0 stay positive.
                query = "select min(time), max(time) from sensor where name='record_start' or name='record_stop'"
                Dim time_table(,) As String = ags_sqlite_get_table(dbh, query, sql)
                If time_table Is Nothing And sql = "" Then
                    sql = "Failed to read Sensor Database"
                End If
                If sql <> "" Then
                    Throw New Exception(sql)
                End If
                Try
                    t0 = time_table(1, 0)
                    t1 = time_table(1, 1)
                    t0_ok = True
                    If t1 <= t0 Then t1 = t0 + 1
                Catch ex As Exception
                    t0_ok = False
                End Try

                query = "select value from sensor where name='timezone_offset'"
                time_table = ags_sqlite_get_table(dbh, query, sql)
                If time_table Is Nothing And sql = "" Then
                    sql = "Failed to read Sensor Database"
                End If
                If sql <> "" Then
                    Throw New Exception(sql)
                End If
                Try
                    ' A stored offset marks the time zone as known, and that stops the estimate
                    ' after the Try from running.
                    m_timezone_offset = time_table(1, 0)
                    Me.have_timezone_offset = True
                    timezone_offset_loaded = True
                Catch ex As Exception
                    timezone_offset_loaded = False
                End Try

                query = "select value from sensor where name='timezone_label'"
                time_table = ags_sqlite_get_table(dbh, query, sql)
                If time_table Is Nothing And sql = "" Then
                    sql = "Failed to read Sensor Database"
                End If
                If sql <> "" Then
                    Throw New Exception(sql)
                End If
                Try
                    m_timezone_label = time_table(1, 0)
                Catch ex As Exception
                    m_timezone_label = ""
                End Try

                'first time asking if user wants to ignore sensors
                If main_form.sensor_ignore_prompt_enabled _
                    AndAlso Not main_form.sensor_ignore _
                    AndAlso t1 > t0 Then

                    ' Takes the largest number of rows for any one sensor name. Divided by the
                    ' recording length, this gives readings per second; for example, 50000 rows
                    ' over 100 s is 500, which is then compared with sensor_ignore_prompt_min.
                    query = "select count(*) as num from sensor group by name order by num desc limit 1"
                    time_table = ags_sqlite_get_table(dbh, query, sql)
                    If time_table Is Nothing And sql = "" Then
                        sql = "Failed to read Sensor Database"
                    End If
                    If sql <> "" Then
                        Throw New Exception(sql)
                    End If

                    Try
                        Dim n_records As Long = time_table(1, 0)
                        'too many readings per second means the player is 
                        'about to bog down.  But give all clips
                        'some time to consider the issue
                        If ((n_records / (t1 - t0) >= main_form.sensor_ignore_prompt_min) _
                            And main_form.sensor_ignore_prompt_enabled) Then
                            ' The prompt is disabled before asking, so at most one clip asks,
                            ' whatever the answer.
                            main_form.sensor_ignore_prompt_enabled = False

                            If MsgBox("There seem to be too many sensor readings.  Sometimes sensors are installed incorrectly leading to too many false readings, and slowing the playback software.  If you think these sensor readings are inaccurate, you can ignore them to speed up the viewer.  Would you like to ignore false sensors?", vbCritical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Ignore False Sensors?") = MsgBoxResult.Yes Then
                                'disable sensor database to save processing
                                main_form.sensor_ignore = True
                                main_form.sensor_ignore_prompt_revert = True
                            End If
                        End If
                    Catch ex As Exception
                    End Try

                End If
            End If
            load = True
        Catch ex As Exception
            load = False
            ' A non-empty sql means the video itself opened and only the sensor data failed, so
            ' load stays True and path_db is cleared below.
            If sql <> "" Then
                bg = "Error reading sensor database for video " _
                    & path & ".  Some sensors may be lost.  " _
                    & sql
                load = True
            Else
                bg = ex.StackTrace
                bg = "Error opening video " & path & ".  " & ex.Message
            End If
            main_form.ErrMsg(bg, "")
        End Try

        If dbh <> 0 Then
            sqlite_close(dbh)
        End If
        If sql <> "" Then
            'error getting default sensors from db
            path_db = ""
        End If

        ' The estimate runs only when no stored offset exists and the file name held a time. With
        ' database times, the difference between the file-name clock read as local time (stamp_t)
        ' and the recorded t0 is rounded to whole hours and added to localtime_offset(). For
        ' example, a difference of 7190 s gives Int(1.997+0.5)=2, which is 7200. Without them, the
        ' local UTC offset at the file-name time is used.
        If Not have_timezone_offset AndAlso stamp_ok Then
            Dim local_offset As Integer
            local_offset = localtime_offset()
            If t0_ok Then
                'use timestamps, can not ask server timestamp
                m_timezone_offset = local_offset _
                                + Int((stamp_t - t0) / 3600 + 0.5) * 3600
            Else
                Dim time0 As New DateTime(g.tm_year + 1900, _
                                         g.tm_mon + 1, _
                                         g.tm_mday, _
                                         g.tm_hour, _
                                         g.tm_min, _
                                         g.tm_sec)
                m_timezone_offset = _
                    System.TimeZone.CurrentTimeZone.GetUtcOffset(time0).TotalSeconds
            End If
            have_timezone_offset = True
        End If
        ' A known offset is passed on to main_form.timezone_guess, while an unknown one is asked
        ' for with 0, and only a non-zero answer is adopted.
        If have_timezone_offset Then
            main_form.timezone_guess(busid, m_timezone_offset)
        Else
            Dim offset As Long
            offset = main_form.timezone_guess(busid, 0)
            If (offset <> 0) Then
                m_timezone_offset = offset
                have_timezone_offset = True
            End If
        End If

        ' Without database times, the clip gets a one-second span starting at t0, which is the
        ' file-name time when one was parsed.
        If load And Not t0_ok Then
            secs = 1
            t1 = t0 + secs
        End If
    End Function

    ''' <summary>
    ''' Deletes any existing file, then creates the version table holding (2,0) and the sensor table
    ''' with name and time indexes, all in one transaction. The loop runs once, because health is
    ''' set False. The function returns False only when sqlite_open gives 0; errors from the
    ''' individual statements are not checked.
    ''' </summary>
    Public Function db_create(ByVal path_db As String) As Boolean
        Dim dbh As Int64 = 0
        Dim result As String = ""
        Dim health As Boolean
        Dim sql As String
        db_create = False
        Do
            kill_catch(path_db)
            dbh = sqlite_open(path_db, 0, result)
            If 0 = dbh Then Exit Do
            ags_sqlite_get_table(dbh, "begin", result)
            sql = "create table version"
            sql = sql & "(major integer" _
                & " ,minor integer)"
            ags_sqlite_get_table(dbh, sql, result)
            sql = "insert into version (major, minor) values (2,0)"
            ags_sqlite_get_table(dbh, sql, result)
            sql = "create table sensor"
            sql = sql & "(time long," _
                    & " name varchar(20)," _
                    & " label varchar(20)," _
                    & " value float," _
                    & " pin int)"
            ags_sqlite_get_table(dbh, sql, result)
            sql = ""
            sql = sql & "create index sensor_idx_name on sensor (name)"
            ags_sqlite_get_table(dbh, sql, result)
            sql = "create index sensor_idx_time on sensor (time)"
            ags_sqlite_get_table(dbh, sql, result)
            ags_sqlite_get_table(dbh, "commit", result)
            db_create = True

            health = False
        Loop While health
        If dbh <> 0 Then
            sqlite_close(dbh)
        End If
    End Function

    ''' <summary>
    ''' Writes the sensor data for the span t0..t1 from this clip's database (Me.path_db) into the
    ''' target path_db. It does nothing when there is no source or when the source is a .tmp
    ''' extraction. Errors are swallowed, and the single-pass Do lets a failed open skip straight to
    ''' closing the handles.
    ''' </summary>
    Public Sub clip_db( _
            ByVal path_db As String, _
            ByVal t0 As Double, _
            ByVal t1 As Double)

        Dim sql As String = ""
        Dim values As String
        Dim bg As String
        Dim fg As String
        Dim table(,) As String
        Dim dbh As Integer
        Dim bg_dbh As Integer
        Dim e As Exception

        If Len(Me.path_db) = 0 Then Exit Sub
        If ".tmp" = System.IO.Path.GetExtension(Me.path_db) Then Exit Sub

        'Add start and stop sensors
        Dim i0, i1 As Long
        Do
            Try
                If Not File.Exists(path_db) Then
                    db_create(path_db)
                End If

                bg_dbh = ags_sqlite_open(Me.path_db, 0, sql)
                If 0 = bg_dbh Then Exit Do
                dbh = ags_sqlite_open(path_db, 0, sql)
                If 0 = dbh Then Exit Do

                ags_sqlite_get_table(dbh, "begin transaction", sql)

                bg = "insert into sensor (time, name, label, value, pin) values "
                ' For each sensor name this takes its last reading at or before t0, so the new
                ' clip starts in the correct state. For example, a reading at 90 with t0=100 is
                ' copied with time 100.
                fg = " select s.time, s.name, s.label, s.value, s.pin from sensor s, (select max(time) as time, name from sensor " _
                     & " where time <= " & t0 _
                     & " group by name) sub" _
                     & " where s.name = sub.name" _
                     & " and s.time = sub.time"
                table = ags_sqlite_get_table(bg_dbh, fg, sql)
                ' Column 0, the original time, is skipped and replaced by t0. The other values are
                ' quoted, with embedded double quotes doubled.
                For i0 = 1 To UBound(table, 1)
                    values = CStr(t0)
                    For i1 = 1 To UBound(table, 2)
                        If values.Length > 0 Then
                            values = values & ","
                        End If
                        values = values & """" & Replace(table(i0, i1), """", """""") & """"
                    Next i1
                    ags_sqlite_get_table(dbh, bg & "(" & values & ")", sql)
                Next i0

                ' Readings strictly after t0 and up to t1 are copied with all columns, including
                ' their original times.
                fg = "where time > " & t0
                fg = fg & " and time <= " & t1
                fg = "select time, name, label, value, pin from sensor " & fg
                table = ags_sqlite_get_table(bg_dbh, fg, sql)
                For i0 = 1 To UBound(table, 1)
                    values = ""
                    For i1 = 0 To UBound(table, 2)
                        If values.Length > 0 Then
                            values = values & ","
                        End If
                        values = values & """" & Replace(table(i0, i1), """", """""") & """"
                    Next i1
                    ags_sqlite_get_table(dbh, bg & "(" & values & ")", sql)
                Next i0


                ' Markers at t0 and t1 are what load later reads back as the clip's span.
                values = bg & "(" & CStr(t0) & ",'record_start','record_start',1,'record_start')"
                ags_sqlite_get_table(dbh, values, sql)
                values = bg & "(" & CStr(t1) & ",'record_stop','record_stop',1,'record_stop')"
                ags_sqlite_get_table(dbh, values, sql)

                ags_sqlite_get_table(dbh, "commit transaction", sql)
            Catch e
            End Try
            Exit Do
        Loop

        If bg_dbh <> 0 Then
            sqlite_close(bg_dbh)
        End If

        If dbh <> 0 Then
            sqlite_close(dbh)
        End If
    End Sub

    ''' <summary>
    ''' With no argument this returns the default path. A negative or too-large index falls back to
    ''' slot 0, so path(7) on three entries returns path_list(0).
    ''' </summary>
    Public Function path(Optional ByVal index As Long = -1) As String
        If (index < 0) Then index = default_path_index
        If (index < 0) Or (index >= path_count) Then
            index = 0
        End If
        path = path_list(index)
    End Function

    ''' <summary>
    ''' Exact string comparison against every entry, including empty ones.
    ''' </summary>
    Public Function path_matches(ByVal path As String) As Boolean
        Dim n As Long
        For n = 0 To UBound(path_list)
            If path_list(n) = path Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function path_count() As Integer
        path_count = UBound(path_list) + 1
    End Function

    ''' <summary>
    ''' Returns False without touching anything when secs is within one second of the current span.
    ''' Otherwise it sets t1 = t0 + secs and rewrites the record_stop marker, adding record_start if
    ''' none exists. For example, t0=100, t1=160 and secs=90 give dt=30, so t1 becomes 190. It
    ''' returns True even if the database could not be opened.
    ''' </summary>
    Public Function fixup_duration(ByVal secs As Double) As Boolean
        Dim sql As String = ""
        Dim dt As Double
        Dim result As Array

        dt = secs - (t1 - t0)
        dt = IIf(dt < 0, -dt, dt)

        If dt <= 1 Then
            Return False
        End If

        Do
            Try
                t1 = t0 + secs
                dbh = ags_sqlite_open(path_db, 0, sql)
                If 0 = dbh Then Exit Do

                result = ags_sqlite_get_table(dbh, "delete from sensor where name='record_stop'", sql)

                result = ags_sqlite_get_table(dbh, "select time from sensor where name='record_start'", sql)
                ' A result with an upper bound of 0 or less means no record_start row came back,
                ' beyond row 0.
                If UBound(result) <= 0 Then
                    result = ags_sqlite_get_table(dbh, "insert into sensor (time, value, name, label) values (" _
                                                  & t0 _
                                                  & ", " _
                                                  & t0 _
                                                  & ", 'record_start', 'record_start')", _
                                                  sql)
                End If
                result = ags_sqlite_get_table(dbh, "insert into sensor (time, value, name, label) values (" _
                                              & t1 _
                                              & ", " _
                                              & t1 _
                                              & ", 'record_stop', 'record_stop')", _
                                              sql)
            Catch ex As Exception
                sql = ex.Message
            End Try
            Exit Do
        Loop

        If dbh <> 0 Then
            sqlite_close(dbh)
            dbh = 0
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the first position whose name matches, or -1 when none does.
    ''' </summary>
    Public Function sensor_index(ByVal name As String) As Integer
        Dim i As Integer
        sensor_index = -1
        For i = 0 To sensors.Length - 1
            If sensors(i).name = name Then
                sensor_index = i
                Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' Sorts clips by ascending t0 through the IComparer interface. The Double difference is
    ''' converted to Integer, so clips whose t0 values differ by less than half a second compare as
    ''' equal.
    ''' </summary>
    Public Class CompareT0
        Implements System.Collections.IComparer

        Public Function Compare(ByVal x As Object, _
                                ByVal y As Object) _
                                As Integer Implements System.Collections.IComparer.Compare

            Dim clipX As VideoClip = x
            Dim clipY As VideoClip = y

            Return clipX.t0 - clipY.t0
        End Function
    End Class

End Class
