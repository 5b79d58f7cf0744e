''' <summary>
''' Checks how a recording folder loads into the main form. The shared fixture starts the form
''' without opening anything, so each test loads the recording its own way: file_open, the date
''' filter, the recent-files menu, a drop, or a cancelled load. The Errors and Clip helpers read the
''' form's private progress dialog and bus_clips collection through Field, so assertions can inspect
''' loader state the UI does not show. A second form started with StartMainForm(True) shows what is
''' restored from saved settings.
''' </summary>
Public Class OpenRecordingTests
    Inherits RecordingFixture

    Public Sub New()
        ' open:=False leaves the fixture's form empty, so each test chooses how the recording is
        ' opened.
        MyBase.New(open:=False)
    End Sub

    Private Function Errors() As String
        Dim prog As Progress = Field(f, "prog")
        ' Joins the progress dialog's error messages one per line; an empty string means the load
        ' reported no errors.
        Return String.Join(vbLf, prog.ErrMsgList.Items.Cast(Of Object).Select(Function(o) o.ToString()))
    End Function

    Private Function Clip(ByVal name As String) As VideoClip
        ' Searches every bus's clips for the one whose first file has this name, and returns
        ' Nothing when none matches.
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
        ' The three rows are bus12's video clip, the camera-first bus12 clip in clips\, and bus7's
        ' clip, grouped under two buses.
        Assert.Equal(3, f.lstFiles.Items.Count)
        Assert.Equal(2, CType(Field(f, "bus_clips"), Collection).Count)

        Dim c = Clip("bus12-20091030-123000-00.avi")
        Assert.Equal(TestRecording.Bus12Start, CLng(c.t0))
        Assert.Equal(TestRecording.Bus12Start + 60, CLng(c.t1))
        Assert.Equal(TestRecording.Bus12Offset, c.m_timezone_offset)
        ' Sensor 3 rises to 1 at 10 s and again at 30 s, which gives the two alarms.
        Assert.Equal(2L, c.alarm_count)
        ' The -00 and -01 AVI files make one clip with two camera paths.
        Assert.Equal(2, c.path_count())
        Dim row = f.lstFiles.Items.Cast(Of ListViewItem).First(Function(i) CInt(i.Tag) = c.playlist_index)
        ' The time shown is the start shifted by bus12's 3600 s offset, so 12:30 UTC reads 01:30
        ' PM; the subitems hold the bus id, 60 s shown as 01:00, and the alarm count.
        Assert.Equal("01:30:00PM Oct 30 2009", row.Text)
        Assert.Equal({"bus12", "01:00", "2"}, {row.SubItems(1).Text, row.SubItems(2).Text, row.SubItems(3).Text})

        ' Sensor rises: ALM twice and STP once on bus12, WRN once on bus7.
        Dim sensors = f.lstSensor.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(3).Text & "@" & i.SubItems(2).Text).ToArray()
        ' Each entry is sensor name and bus joined by @, and they are sorted so the check does not
        ' depend on load order.
        Assert.Equal({"3@bus12", "3@bus12", "5@bus12", "7@bus7"}, sensors.OrderBy(Function(s) s).ToArray())

        ' Only bus12 has a .gsxcfg file in config\.
        Assert.Equal({"bus12"}, f.lstConfig.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
        Assert.NotNull(f.graph_panel.ImageBG)
        ' After the clips are drawn, the background image is at least as wide as the panel.
        Assert.True(f.graph_panel.ImageBG.Width >= f.graph_panel.Width)
    End Sub

    ''' <summary>
    ''' Returns the bus ids of the listed clips, read from the second column.
    ''' </summary>
    Private Function ShownIds() As String()
        Return f.lstFiles.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray()
    End Function

    <Fact>
    Public Sub ByDateShowsOnlyTheChosenDaysClipsAndIsKeptForTheNextStart()
        f.file_open({rec.Root})
        f.menu_view_clip_filter_by_date.PerformClick()
        Assert.True(f.MonthCalendar.Visible)
        ' The bolded days are the two days that have clips: bus12's start day and bus7's.
        Assert.Equal({New Date(2009, 10, 30), New Date(2009, 10, 31)}, f.MonthCalendar.BoldedDates.OrderBy(Function(d) d).ToArray())

        Dim day As New Date(2009, 10, 31)
        ' Calls the calendar handler through reflection, as picking a day would; bus7's day leaves
        ' only its clip.
        Invoke(f, "MonthCalendar_DateSelected", f.MonthCalendar, New DateRangeEventArgs(day, day))
        Assert.Equal({"bus7"}, ShownIds())
        day = New Date(2009, 10, 30)
        Invoke(f, "MonthCalendar_DateSelected", f.MonthCalendar, New DateRangeEventArgs(day, day))
        ' Bus12's day holds both its video clip and the camera-first clip.
        Assert.Equal({"bus12", "bus12"}, ShownIds())

        ' A new form restores the saved view: lastView 1 is the by-date filter, shown with its
        ' calendar.
        Using g As main_form = StartMainForm(True)
            Assert.Equal(1, g.lastView)
            Assert.True(g.MonthCalendar.Visible)
        End Using

        ' Going back to All hides the calendar and lists all three clips again.
        f.menu_view_clip_filter_all.PerformClick()
        Assert.False(f.MonthCalendar.Visible)
        Assert.Equal(3, f.lstFiles.Items.Count)
    End Sub

    <Fact>
    Public Sub AFileInsideTheRecordingOpensTheWholeRecording()
        ' Opening one .db file inside video\ loads the whole recording.
        f.file_open({Path.Combine(rec.Root, "video", "bus7-20091031-080000-00.db")})
        Assert.Equal(3, f.lstFiles.Items.Count)
    End Sub

    <Fact>
    Public Sub RecentFilesListsTheNewestFirstAtTheNextStartAndOpensIt()
        ' Two files and then the folder are opened in turn, and each one becomes a recent entry.
        Dim opened = {Path.Combine(rec.Root, "video", "bus7-20091031-080000-00.avi"), Path.Combine(rec.Root, "video", "bus7-20091031-080000-00.db"), rec.Root}
        For Each p In opened
            f.file_open({p})
        Next
        f.Close()
        Using g As main_form = StartMainForm(True)
            ' OnPopup is protected, so it is invoked through reflection to build the recent list
            ' the way opening the menu would.
            GetType(MenuItem).GetMethod("OnPopup", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(g.menu_recent, {EventArgs.Empty})
            Assert.Equal(opened.Reverse(), g.menu_recent.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
            ' The top entry is the folder, so clicking it loads all three clips.
            g.menu_recent.MenuItems(0).PerformClick()
            Assert.Equal(3, g.lstFiles.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub FilesDroppedOnTheClipListOpen()
        Dim data As New DataObject(DataFormats.FileDrop, {Path.Combine(rec.Root, "video", "bus7-20091031-080000-00.avi")})
        ' Calls the drop handler directly with a FileDrop payload holding one bus7 AVI; afterwards
        ' only bus7 is listed.
        Invoke(f, "lstFiles_DragDrop", f.lstFiles, New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Assert.Equal({"bus7"}, ShownIds())
    End Sub

    <Fact>
    Public Sub AStagePushedAtOnceInsideAnotherStartsWhereItsParentStands()
        ' As dir_open pushes "Sensors" and bus_clips_loaded at once pushes "Clip Timeline".
        Dim prog As Progress = Field(f, "prog")
        prog.Start("Loading Videos", "Reading list of video clips")
        prog.Push(0.7, "Clips")
        prog.Pop()
        prog.Push(0.9, "Sensors")
        prog.Push(0.3, "Clip Timeline")
        prog.setprogress(0)
        ' Clips ended at 70 %, so the nested stage at its own 0 must read 70 %, where its parent
        ' Sensors stands, and not the start of the bar.
        Assert.Equal(70, prog.ProgBar.Value * 100 \ prog.ProgBar.Maximum)
        prog.Done()
    End Sub

    <Fact>
    Public Sub CancelDuringLoadLeavesAnEmptyView()
        Dim prog As Progress = Field(f, "prog")
        ' The timer can tick only while file_open pumps messages, so Cancel is pressed during the
        ' load; it stops itself so it presses once.
        Dim t As New Timer With {.Interval = 1}
        AddHandler t.Tick, Sub()
                               t.Stop()
                               prog.cmd_cancel.PerformClick()
                           End Sub
        t.Start()
        f.file_open({rec.Root})
        Assert.Empty(f.lstFiles.Items)
        Assert.Empty(f.lstSensor.Items)
        ' A cancelled load leaves no clip rows, no sensor rows and no bus clips.
        Assert.Equal(0, f.bus_clips_total())
    End Sub

End Class
