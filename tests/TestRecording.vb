Imports System.Runtime.InteropServices

''' <summary>
''' Writes a small recording folder at run time: video\ with two buses in camera-last names (.avi,
''' .db, .smi), clips\ with one camera-first clip, config\ with a .gsxcfg, and empty clip\ and
''' still\ for what is saved. Times are seconds since 1970 UTC.
''' </summary>
Public Class TestRecording
    Public ReadOnly Root As String

    ' bus12 starts 2009-10-30 12:30:00 UTC and runs 60 s; bus7 starts 2009-10-31 08:00:00 UTC and runs 30 s.
    Public Const Bus12Start As Long = 1256905800
    Public Const Bus7Start As Long = 1256976000
    Public Const Bus12Offset As Long = 3600

    Public Sub New(Optional ByVal withGps As Boolean = True)
        Root = Path.Combine(Path.GetTempPath(), "zalratix-rec-" & Guid.NewGuid().ToString("N"))
        For Each d In {"video", "clips", "config", "clip", "still"}
            Directory.CreateDirectory(Path.Combine(Root, d))
        Next
        Dim video = Path.Combine(Root, "video")
        WriteAvi(Path.Combine(video, "bus12-20091030-123000-00.avi"), 1500)
        WriteAvi(Path.Combine(video, "bus12-20091030-123000-01.avi"), 1500)
        File.WriteAllText(Path.Combine(video, "bus12-20091030-123000-00.smi"), "<SAMI></SAMI>")
        WriteDb(Path.Combine(video, "bus12-20091030-123000-00.db"), Bus12Start, 60, Bus12Offset, withGps, {
            {10, "3", 1}, {20, "3", 0}, {30, "3", 1}, {40, "5", 1}})
        WriteAvi(Path.Combine(video, "bus7-20091031-080000-00.avi"), 750)
        File.WriteAllText(Path.Combine(video, "bus7-20091031-080000-00.smi"), "<SAMI></SAMI>")
        WriteDb(Path.Combine(video, "bus7-20091031-080000-00.db"), Bus7Start, 30, 0, withGps, {{5, "7", 1}})
        WriteAvi(Path.Combine(Root, "clips", "1_20091030-130000_a123n1_bus12.avi"), 250)
        File.WriteAllText(Path.Combine(Root, "config", "bus12.gsxcfg"),
            "<?xml version=""1.0""?><zalreto_config><busid>bus12</busid><pulses_per_mile>4000</pulses_per_mile>" &
            "<timezone_list>US/Pacific</timezone_list><timezone_list>US/Eastern</timezone_list><timezone>US/Pacific</timezone>" &
            "<motion_grid>1</motion_grid></zalreto_config>")
    End Sub

    ''' <summary>A RIFF AVI header with its main header (avih) at 25 frames a second.</summary>
    Public Shared Sub WriteAvi(ByVal file As String, ByVal frames As Integer)
        Using w As New BinaryWriter(System.IO.File.Create(file))
            Dim ascii = System.Text.Encoding.ASCII
            w.Write(ascii.GetBytes("RIFF")) : w.Write(4 + 12 + 8 + 56) : w.Write(ascii.GetBytes("AVI "))
            w.Write(ascii.GetBytes("LIST")) : w.Write(4 + 8 + 56) : w.Write(ascii.GetBytes("hdrl"))
            w.Write(ascii.GetBytes("avih")) : w.Write(56)
            w.Write(40000) : w.Write(0) : w.Write(0) : w.Write(0) : w.Write(frames)
            For i = 1 To 9 : w.Write(0) : Next
        End Using
    End Sub

    ''' <summary>record_start/stop, the time zone, and rows (seconds after start, name, value) with
    ''' the pin taken from the name; speed rows, and GPS rows with withGps, every 10 s: the latitude
    ''' goes from 49'16.700N to 49'17.300N in 60 s at 123'07.300W.</summary>
    Public Shared Sub WriteDb(ByVal file As String, ByVal t0 As Long, ByVal secs As Long, ByVal tz As Long, ByVal withGps As Boolean, ByVal rows As Object(,))
        Dim db = Sqlite.Open(file)
        Sqlite.Exec(db, "create table version(major integer, minor integer)")
        Sqlite.Exec(db, "create table sensor(time long, name varchar(20), label varchar(20), value float, pin int)")
        Const ins = "insert into sensor(time, name, label, value, pin) values (?, ?, ?, ?, ?)"
        Sqlite.Exec(db, ins, t0, "record_start", "record_start", 1, 0)
        Sqlite.Exec(db, ins, t0 + secs, "record_stop", "record_stop", 1, 0)
        If tz <> 0 Then
            Sqlite.Exec(db, ins, t0, "timezone_offset", "timezone_offset", tz, 0)
            Sqlite.Exec(db, ins, t0, "timezone_label", "timezone_label", "CET", 0)
        End If
        For i = 0 To rows.GetUpperBound(0)
            Sqlite.Exec(db, ins, t0 + CLng(rows(i, 0)), rows(i, 1), rows(i, 1), rows(i, 2), CInt(rows(i, 1)))
        Next
        For s = 0 To secs Step 10
            Sqlite.Exec(db, ins, t0 + s, "speed_mph", "speed_mph", 30 + s / 2, 0)
            If withGps Then Sqlite.Exec(db, ins, t0 + s, "gps", "gps", String.Format("49'{0:00.000}N 123'07.300W", 16.7 + s / 100), 0)
        Next
        Sqlite.Close(db)
    End Sub

    Public Sub Delete()
        Try
            Directory.Delete(Root, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

''' <summary>Just enough of SQLite 3 to write test data with bound parameters.</summary>
Public Module Sqlite
    <DllImport("libsqlite3.so.0")> Private Function sqlite3_open(ByVal file As String, ByRef db As IntPtr) As Integer
    End Function
    <DllImport("libsqlite3.so.0")> Private Function sqlite3_close(ByVal db As IntPtr) As Integer
    End Function
    <DllImport("libsqlite3.so.0")> Private Function sqlite3_prepare_v2(ByVal db As IntPtr, ByVal sql As String, ByVal n As Integer, ByRef stmt As IntPtr, ByVal tail As IntPtr) As Integer
    End Function
    <DllImport("libsqlite3.so.0")> Private Function sqlite3_bind_text(ByVal stmt As IntPtr, ByVal i As Integer, ByVal s As String, ByVal n As Integer, ByVal destructor As IntPtr) As Integer
    End Function
    <DllImport("libsqlite3.so.0")> Private Function sqlite3_bind_double(ByVal stmt As IntPtr, ByVal i As Integer, ByVal d As Double) As Integer
    End Function
    <DllImport("libsqlite3.so.0")> Private Function sqlite3_step(ByVal stmt As IntPtr) As Integer
    End Function
    <DllImport("libsqlite3.so.0")> Private Function sqlite3_column_text(ByVal stmt As IntPtr, ByVal i As Integer) As IntPtr
    End Function
    <DllImport("libsqlite3.so.0")> Private Function sqlite3_finalize(ByVal stmt As IntPtr) As Integer
    End Function

    Public Function Open(ByVal file As String) As IntPtr
        Dim db As IntPtr
        If sqlite3_open(file, db) <> 0 Then Throw New IOException("cannot open " & file)
        Return db
    End Function

    Public Sub Close(ByVal db As IntPtr)
        sqlite3_close(db)
    End Sub

    ''' <summary>Runs sql with its ? parameters bound; returns the first column of each row.</summary>
    Public Function Exec(ByVal db As IntPtr, ByVal sql As String, ParamArray args() As Object) As List(Of String)
        Dim stmt As IntPtr
        If sqlite3_prepare_v2(db, sql, -1, stmt, IntPtr.Zero) <> 0 Then Throw New InvalidOperationException(sql)
        For i = 0 To args.Length - 1
            If TypeOf args(i) Is String Then
                sqlite3_bind_text(stmt, i + 1, args(i), -1, New IntPtr(-1))
            Else
                sqlite3_bind_double(stmt, i + 1, CDbl(args(i)))
            End If
        Next
        Dim result As New List(Of String)
        While sqlite3_step(stmt) = 100
            result.Add(Marshal.PtrToStringAnsi(sqlite3_column_text(stmt, 0)))
        End While
        sqlite3_finalize(stmt)
        Return result
    End Function
End Module
