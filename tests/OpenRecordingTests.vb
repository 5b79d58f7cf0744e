Public Class OpenRecordingTests
    Implements IDisposable

    Private ReadOnly rec As New TestRecording()
    Private ReadOnly f As main_form = StartMainForm()

    Public Sub Dispose() Implements IDisposable.Dispose
        f.Close()
        rec.Delete()
    End Sub

    Private Function Errors() As String
        Dim prog As Progress = Field(f, "prog")
        Return String.Join(vbLf, prog.ErrMsgList.Items.Cast(Of Object).Select(Function(o) o.ToString()))
    End Function

    Private Function Clip(ByVal name As String) As VideoClip
        For Each b As BusVideos In Field(f, "bus_clips")
            For Each c As VideoClip In b.clips
                If Path.GetFileName(c.path(0)) = name Then Return c
            Next
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub OpensFolderIntoClipSensorConfigListsAndGraph()
        f.file_open({rec.Root})
        Assert.Equal("", Errors())
        Assert.Equal(3, f.lstFiles.Items.Count)
        Assert.Equal(2, CType(Field(f, "bus_clips"), Collection).Count)

        Dim c = Clip("bus12-20091030-123000-00.avi")
        Assert.Equal(TestRecording.Bus12Start, CLng(c.t0))
        Assert.Equal(TestRecording.Bus12Start + 60, CLng(c.t1))
        Assert.Equal(TestRecording.Bus12Offset, c.m_timezone_offset)
        Assert.Equal(2L, c.alarm_count)
        Assert.Equal(2, c.path_count())
        Dim row = f.lstFiles.Items.Cast(Of ListViewItem).First(Function(i) CInt(i.Tag) = c.playlist_index)
        Assert.Equal("01:30:00PM Oct 30 2009", row.Text)
        Assert.Equal({"bus12", "01:00", "2"}, {row.SubItems(1).Text, row.SubItems(2).Text, row.SubItems(3).Text})

        ' Sensor rises: ALM twice and STP once on bus12, WRN once on bus7.
        Dim sensors = f.lstSensor.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(3).Text & "@" & i.SubItems(2).Text).ToArray()
        Assert.Equal({"3@bus12", "3@bus12", "5@bus12", "7@bus7"}, sensors.OrderBy(Function(s) s).ToArray())

        Assert.Equal({"unit"}, f.lstConfig.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
        Assert.NotNull(f.graph_panel.ImageBG)
        Assert.True(f.graph_panel.ImageBG.Width >= f.graph_panel.Width)
    End Sub

End Class
