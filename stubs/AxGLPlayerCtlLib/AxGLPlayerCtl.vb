' Stand-in for the maker's ActiveX video player (AxGLPlayerCtlLib.AxGLPlayerCtl), whose interop
' assembly and control cannot be had here. It is a plain Control with the members and events the
' viewer calls: a real playlist and play clock, clip lengths read from the AVI headers, clip saving
' by copying the source files' bytes (and a source .smi) and stills saved from its own surface. It
' does not decode or render video, and it raises no GPSRefresh, since nothing here carries live GPS.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO

Namespace AxGLPlayerCtlLib

    Public Class Events_SaveClipProgressEvent
        Public part As Integer
        Public total As Integer
        Public Sub New(ByVal part As Integer, ByVal total As Integer)
            Me.part = part
            Me.total = total
        End Sub
    End Class

    Public Class Events_SaveClipCompleteEvent
        Public result As Integer
        Public Sub New(ByVal result As Integer)
            Me.result = result
        End Sub
    End Class

    Public Class Events_GPSRefreshEvent
        Public lat As Double
        Public lon As Double
    End Class

    Public Delegate Sub Events_SaveClipProgressEventHandler(ByVal sender As Object, ByVal e As Events_SaveClipProgressEvent)
    Public Delegate Sub Events_SaveClipCompleteEventHandler(ByVal sender As Object, ByVal e As Events_SaveClipCompleteEvent)
    Public Delegate Sub Events_GPSRefreshEventHandler(ByVal sender As Object, ByVal e As Events_GPSRefreshEvent)

    Public Class AxGLPlayerCtl
        Inherits Control
        Implements ISupportInitialize

        Public Event SaveClipProgress As Events_SaveClipProgressEventHandler
        Public Event SaveClipComplete As Events_SaveClipCompleteEventHandler
        Public Event GPSRefresh As Events_GPSRefreshEventHandler

        ' Each clip is its list of files; PlayListAppend("") closes the clip being built.
        Private m_clips As New List(Of List(Of String))
        Private m_durations As New List(Of Double)  ' read from each clip's AVI headers once
        Private m_open As List(Of String)
        Private m_index As Integer = -1
        Private m_pause As Integer = 1
        Private m_base As Double          ' play time when the clock was last set
        Private m_since As DateTime       ' when the clock was last set
        Private m_status As String = ""
        Private m_deinterlace As Integer
        Private m_saves As New List(Of KeyValuePair(Of String, List(Of String)))
        Private WithEvents m_refresh As New Timer()

        Public Sub New()
            BackColor = Color.Black
            ForeColor = Color.White
            DoubleBuffered = True
            m_refresh.Interval = 250
            m_refresh.Enabled = True
        End Sub

        Public Property OcxState As AxHost.State

        Public ReadOnly Property StatusText As String
            Get
                Return m_status
            End Get
        End Property

        Public ReadOnly Property DeinterlaceFilter As Integer
            Get
                Return m_deinterlace
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Sub PlayListClear()
            m_clips.Clear()
            m_durations.Clear()
            m_open = Nothing
            m_index = -1
            SetClock(0)
        End Sub

        Public Sub PlayListAppend(ByVal path As String)
            If path = "" Then
                If m_open IsNot Nothing Then
                    m_clips.Add(m_open)
                    m_durations.Add(m_open.Max(Function(f) AviSeconds(f)))
                End If
                m_open = Nothing
            Else
                If m_open Is Nothing Then m_open = New List(Of String)
                m_open.Add(path)
            End If
        End Sub

        ''' <summary>Seconds of clip index: frames times microseconds per frame from the longest
        ''' AVI main header among its files; 0 when none can be read.</summary>
        Public Function GetPlayListIndexDuration(ByVal index As Integer) As Double
            If index < 0 Or index >= m_durations.Count Then Return 0
            Return m_durations(index)
        End Function

        Private Shared Function AviSeconds(ByVal path As String) As Double
            Try
                Dim head(4095) As Byte
                Dim n As Integer
                Using s As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    n = s.Read(head, 0, head.Length)
                End Using
                If n < 12 OrElse System.Text.Encoding.ASCII.GetString(head, 0, 4) <> "RIFF" OrElse System.Text.Encoding.ASCII.GetString(head, 8, 4) <> "AVI " Then Return 0
                For i As Integer = 12 To n - 32
                    If head(i) = Asc("a") AndAlso System.Text.Encoding.ASCII.GetString(head, i, 4) = "avih" Then
                        Dim usPerFrame As UInteger = BitConverter.ToUInt32(head, i + 8)
                        Dim frames As UInteger = BitConverter.ToUInt32(head, i + 8 + 16)
                        Return CDbl(frames) * usPerFrame / 1000000.0
                    End If
                Next
            Catch ex As IOException
            End Try
            Return 0
        End Function

        Public Function GetPlayListIndex() As Integer
            Advance()
            Return m_index
        End Function

        Public Sub SetPlayListIndex(ByVal index As Integer)
            If index < 0 Or index >= m_clips.Count Then Exit Sub
            m_index = index
            SetClock(0)
        End Sub

        Public Function GetPlayTime() As Double
            Advance()
            Return Clock()
        End Function

        Public Sub SetPlayTime(ByVal t As Double)
            If t < 0 Then t = 0
            SetClock(t)
        End Sub

        Public Function GetPause() As Integer
            Return m_pause
        End Function

        Public Sub SetPause(ByVal pause As Integer)
            SetClock(Clock())
            m_pause = pause
        End Sub

        Public Sub PlayStart()
            If m_index < 0 And m_clips.Count > 0 Then m_index = 0
            SetClock(Clock())
            m_pause = 0
        End Sub

        Public Function GetPlaySpeed() As Double
            Return 1.0
        End Function

        Public Function GetMainVideoIndex() As Integer
            Return 0
        End Function

        Public Sub SetStatusText(ByVal text As String)
            m_status = text
            Invalidate()
        End Sub

        Public Sub SetDeinterlaceFilter(ByVal filter As Integer)
            m_deinterlace = filter
        End Sub

        ''' <summary>The player has no embedded sensor database to give: always fails.</summary>
        Public Function ExtractTo(ByRef aviPath As String, ByRef dbPath As String) As Integer
            Return 1
        End Function

        ''' <summary>Writes the player's surface to path as a JPEG; 0 on success.</summary>
        Public Function SaveStill(ByVal path As String, ByVal videoIndex As Integer) As Integer
            Using bmp As New Bitmap(Math.Max(Width, 1), Math.Max(Height, 1))
                DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
                bmp.Save(path, ImageFormat.Jpeg)
            End Using
            Return 0
        End Function

        Public Sub SaveClipPrepare()
            m_saves.Clear()
        End Sub

        Public Sub SaveClipBegin(ByVal path As String)
            m_saves.Add(New KeyValuePair(Of String, List(Of String))(path, New List(Of String)))
        End Sub

        ''' <summary>Offset and length are whole seconds; without re-encoding the whole source
        ''' file is taken. "blank" stands for a gap and adds nothing.</summary>
        Public Sub SaveClipAppend(ByVal path As String, ByVal offset As Integer, ByVal length As Integer)
            If path <> "blank" Then m_saves(m_saves.Count - 1).Value.Add(path)
        End Sub

        Public Sub SaveClipEnd()
        End Sub

        ''' <summary>Writes every begun file from its sources' bytes, and its .smi, raising
        ''' SaveClipProgress with the files written (part) of all (total), then SaveClipComplete (0,
        ''' or 1 on an I/O error).</summary>
        Public Sub SaveClipCommit()
            Dim result As Integer = 0
            Dim done As Integer = 0
            Try
                For Each save As KeyValuePair(Of String, List(Of String)) In m_saves
                    Using output As New FileStream(save.Key, FileMode.Create, FileAccess.Write)
                        For Each src As String In save.Value
                            Using input As New FileStream(src, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                                input.CopyTo(output)
                            End Using
                        Next
                    End Using
                    ' The .smi beside it is a copy of the one the play list holds before the
                    ' first source that has one.
                    For Each src As String In save.Value
                        Dim clip As List(Of String) = m_clips.FirstOrDefault(Function(c) c.Contains(src))
                        Dim smi As String = If(clip Is Nothing, Nothing, clip.Take(clip.IndexOf(src)).LastOrDefault(Function(f) f.EndsWith(".smi", StringComparison.OrdinalIgnoreCase)))
                        If smi IsNot Nothing Then File.Copy(smi, Path.ChangeExtension(save.Key, ".smi"), True) : Exit For
                    Next
                    done += 1
                    RaiseEvent SaveClipProgress(Me, New Events_SaveClipProgressEvent(done, m_saves.Count))
                Next
            Catch ex As IOException
                result = 1
            End Try
            m_saves.Clear()
            RaiseEvent SaveClipComplete(Me, New Events_SaveClipCompleteEvent(result))
        End Sub

        Private Function Clock() As Double
            If m_pause <> 0 Or m_index < 0 Then Return m_base
            Return m_base + (DateTime.Now - m_since).TotalSeconds
        End Function

        Private Sub SetClock(ByVal t As Double)
            m_base = t
            m_since = DateTime.Now
        End Sub

        ' Past the end of a clip play goes on with the next one, and stops at the end of the last.
        Private Sub Advance()
            If m_index < 0 Then Exit Sub
            Dim d As Double = GetPlayListIndexDuration(m_index)
            While d > 0 And Clock() > d
                If m_index + 1 < m_clips.Count Then
                    Dim over As Double = Clock() - d
                    m_index += 1
                    SetClock(over)
                    d = GetPlayListIndexDuration(m_index)
                Else
                    SetClock(d)
                    m_pause = 1
                End If
            End While
        End Sub

        Private Sub m_refresh_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_refresh.Tick
            If m_pause = 0 Then Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim name As String = ""
            Advance()
            If m_index >= 0 AndAlso m_index < m_clips.Count Then
                For Each f As String In m_clips(m_index)
                    If Not f.EndsWith(".smi", StringComparison.OrdinalIgnoreCase) Then name = Path.GetFileName(f) : Exit For
                Next
            End If
            Dim t As TimeSpan = TimeSpan.FromSeconds(Math.Floor(Clock()))
            Dim text As String = name & vbLf & t.ToString() & IIf(m_pause <> 0, " (paused)", "") & vbLf & m_status
            Using b As New SolidBrush(ForeColor)
                e.Graphics.DrawString(text, Font, b, 8, 8)
            End Using
        End Sub

    End Class

End Namespace
