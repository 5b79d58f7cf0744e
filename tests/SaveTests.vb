''' <summary>
''' Checks saving and mailing a selected span, and saving and mailing stills, from the fixture's
''' recording. The constructor points ZALRATIX_OUTBOX at a folder inside the recording, so mailed
''' messages land there. Drag drives the graph's private mouse handlers through reflection and then
''' the selection menu's popup handler, which sets which items are enabled; SelectSpan builds on
''' Drag. Results are read back from the written AVI and SQLite files, from private form fields such
''' as sel_t0, sel_t1 and sel_cameras, and from the clipboard.
''' </summary>
Public Class SaveTests
    Inherits RecordingFixture

    Private ReadOnly outbox As String
    Private ReadOnly bus12 As VideoClip

    Public Sub New()
        outbox = Path.Combine(rec.Root, "outbox")
        ' Set before any test runs so each test's mail lands in a folder inside this recording.
        Environment.SetEnvironmentVariable("ZALRATIX_OUTBOX", outbox)
        bus12 = VideoClipOf(f, "bus12")
    End Sub

    ''' <summary>Drags with the left button from a point of clip c0 to a point of clip c1, each
    ''' given in seconds into its clip.</summary>
    Private Sub Drag(ByVal c0 As VideoClip, ByVal s0 As Double, ByVal c1 As VideoClip, ByVal s1 As Double)
        ' Converts seconds into a clip to an x on its band, with y at the band's middle.
        Dim at = Function(c As VideoClip, s As Double) New MouseEventArgs(MouseButtons.Left, 1,
            CInt(c.x0 + s * (c.x1 - c.x0) / (c.t1 - c.t0)), CInt((c.y0 + c.y1) / 2), 0)
        Invoke(f, "graph_panel_MouseDown", f.graph_panel, at(c0, s0))
        Invoke(f, "graph_panel_MouseMove", f.graph_panel, at(c1, s1))
        Invoke(f, "graph_panel_MouseUp", f.graph_panel, at(c1, s1))
        ' The popup handler sets the enabled state of the selection menu items that the tests
        ' click next.
        Invoke(f, "menu_sel_Popup", f.menu_sel, EventArgs.Empty)
    End Sub

    ''' <summary>Drags on bus12's band from 10 s to 35 s into the clip; returns the selection.</summary>
    Private Function SelectSpan() As Double()
        Drag(bus12, 10, bus12, 35)
        ' Save is enabled only once the popup handler has seen the selection.
        Assert.True(f.menu_clip_save.Enabled)
        ' Returns the span in absolute seconds, roughly Bus12Start+10 to Bus12Start+35.
        Return {CDbl(Field(f, "sel_t0")), CDbl(Field(f, "sel_t1"))}
    End Function

    <Fact>
    Public Sub SavedClipHoldsTheVideoAndTheSensorRowsOfTheSpan()
        Dim span = SelectSpan()
        Dim prog As Progress = Field(f, "prog"), shown As New List(Of Integer)
        ' Records the bar's percentage each time the player reports save progress.
        AddHandler f.m_player.SaveClipProgress, Sub() shown.Add(prog.ProgBar.Value * 100 \ prog.ProgBar.Maximum)
        f.menu_clip_save.PerformClick()
        ' The one file written is the whole save.
        Assert.Equal({100}, shown)

        ' The saved name is clip_basename at the span start with the trailing -00 removed, so each
        ' camera's -NN suffix can be added back.
        Dim name = Text.RegularExpressions.Regex.Replace(bus12.clip_basename(span(0)), "-00$", "")
        Dim saved = Path.Combine(rec.Root, "clip", name)
        ' The saved AVI matches the source byte for byte, because the test AVIs hold only a
        ' header.
        Assert.Equal(File.ReadAllBytes(bus12.path(0)), File.ReadAllBytes(saved & "-00.avi"))
        ' Only the current camera is saved, so no -01 file exists.
        Assert.False(File.Exists(saved & "-01.avi"))

        Dim db = Sqlite.Open(saved & "-00.db")
        ' Exec returns text, so the times are parsed back to Double.
        Dim times = Sqlite.Exec(db, "select time from sensor").Select(Function(t) CDbl(t)).ToList()
        ' Selects the rows where sensor 3 rises to 1, which are its alarms.
        Dim alarms = Sqlite.Exec(db, "select time from sensor where name = ? and value = ?", "3", 1)
        Dim starts = Sqlite.Exec(db, "select time from sensor where name = ?", "record_start")
        Dim stops = Sqlite.Exec(db, "select time from sensor where name = ?", "record_stop")
        Sqlite.Close(db)
        ' Every row lies inside the span; record_start rows sit at its start and the single
        ' record_stop row at its end, both to 3 decimals.
        Assert.All(times, Sub(t) Assert.InRange(t, span(0), span(1)))
        Assert.All(starts, Sub(t) Assert.Equal(span(0), CDbl(t), 3))
        Assert.Equal(span(1), CDbl(stops.Single()), 3)
        ' The alarm at 10 s becomes the state at the start; the one at 30 s lies inside.
        Assert.Equal({span(0), TestRecording.Bus12Start + 30.0}, alarms.Select(Function(t) CDbl(t)).ToArray())
        ' The progress dialog is no longer busy once the save returns.
        Assert.False(prog.Busy())
    End Sub

    <Fact>
    Public Sub SelectionStartingInNoClipOfItsBusSavesNothing()
        ' From bus7's clip leftwards onto bus12's row: the start lies in no clip of bus7.
        Drag(VideoClipOf(f, "bus7"), 15, bus12, 30)
        ' The drag still enables Save even though its start lies in no clip.
        Assert.True(f.menu_clip_save.Enabled)
        Dim testThread = Threading.Thread.CurrentThread
        ' A 20 s watchdog aborts the test thread if the save hangs; ResetAbort then lets
        ' Assert.Fail report it instead of ending the thread.
        Using watchdog As New Threading.Timer(Sub() testThread.Abort(), Nothing, 20000, Threading.Timeout.Infinite)
            Try
                f.menu_clip_save.PerformClick()
            Catch ex As Threading.ThreadAbortException
                Threading.Thread.ResetAbort()
                Assert.Fail("The save never ended.")
            End Try
        End Using
        ' A span like this writes no file into clip\.
        Assert.Empty(Directory.GetFiles(Path.Combine(rec.Root, "clip")))
        Dim prog As Progress = Field(f, "prog")
        Assert.False(prog.Busy())
    End Sub

    <Fact>
    Public Sub EachCameraGetsItsOwnFileNames()
        SelectSpan()
        ' GatherCameras, called through reflection, fills sel_cameras for the selection and
        ' returns True here.
        Assert.True(CBool(Invoke(f, "GatherCameras", 0)))
        Dim cameras As Collection = Field(f, "sel_cameras")
        Dim names As New List(Of String)
        For Each cam In cameras
            cam.SetName("saved")
            cam.SetPath("/out")
            ' Each camera's video and SMI paths carry its own -NN index, but the DB path keeps -00
            ' for every camera, and only the first camera starts selected.
            names.Add(cam.GetVideoPath() & " " & cam.GetSMIPath() & " " & cam.GetDBPath() & " " & cam.IsSelected())
        Next
        Assert.Equal({"/out\saved-00.avi /out\saved-00.smi /out\saved-00.db True",
                      "/out\saved-01.avi /out\saved-01.smi /out\saved-00.db False"}, names)
    End Sub

    <Fact>
    Public Sub SaveDialogOpensWithOnlyTheCurrentCameraSelected()
        SelectSpan()
        Invoke(f, "GatherCameras", 0)
        Dim cameras As Collection = Field(f, "sel_cameras")
        ' A reopened dialog (after "No" to overwriting) finds the earlier pass's "All" choice.
        For Each cam In cameras
            ' Marks every camera selected, as an earlier All choice would have left them.
            cam.SetSelected(True)
        Next
        Dim dlg As New SaveFileDialogEx(f)
        dlg.SetFile("saved")
        dlg.SetInitialDirectory(rec.Root)
        dlg.SetAvail(cameras)
        ' Opening the dialog resets the selection to the current camera only.
        dlg.ShowDlg()
        Assert.Equal({True, False}, cameras.Cast(Of Object).Select(Function(c) CBool(c.IsSelected())).ToArray())
    End Sub

    <Fact>
    Public Sub EmailedClipLeavesItsMessageAndAttachmentsInTheOutbox()
        SelectSpan()
        f.menu_clip_email.PerformClick()
        ' Exactly one message folder must be written to the outbox.
        Dim message = Directory.GetDirectories(outbox).Single()
        Dim text = File.ReadAllText(Path.Combine(message, "message.txt"))
        Assert.StartsWith("Subject: Video clip from ", text)
        ' The message body names the bus the clip came from.
        Assert.Contains("unit ""bus12""", text)
        Dim avi = Directory.GetFiles(message, "*.avi").Single()
        Assert.Equal(File.ReadAllBytes(bus12.path(0)), File.ReadAllBytes(avi))
        ' The clip's sensor database is attached as a single .db file.
        Assert.Single(Directory.GetFiles(message, "*.db"))
        ' The temporary files are gone once the mail is composed.
        Assert.False(File.Exists(Path.Combine(Path.GetTempPath(), Path.GetFileName(avi))))
    End Sub

    <Fact>
    Public Sub EmailedStillLeavesAnImageInTheOutbox()
        f.menu_still_email.PerformClick()
        Dim message = Directory.GetDirectories(outbox).Single()
        Assert.Contains("Subject: Video image from", File.ReadAllText(Path.Combine(message, "message.txt")))
        Using img = Drawing.Image.FromFile(Directory.GetFiles(message, "*.jpg").Single())
            ' The attached still is as wide as the player.
            Assert.Equal(f.m_player.Width, img.Width)
        End Using
    End Sub

    <Fact>
    Public Sub SavedStillIsAnImageFileInTheStillFolder()
        ' The user accepts the Save As dialog's suggestion.
        Dim t As New Timer With {.Interval = 200}
        ' Polls every 200 ms for a visible form with an accept button and presses it, because the
        ' Save As dialog blocks menu_still's click.
        AddHandler t.Tick, Sub()
                               Dim dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o IsNot f AndAlso o.Visible AndAlso o.AcceptButton IsNot Nothing)
                               If dialog Is Nothing Then Return
                               t.Stop()
                               dialog.AcceptButton.PerformClick()
                           End Sub
        t.Start()
        f.menu_still.PerformClick()
        ' The suggested name is bus12 with the local time 13:30, from its 3600 s offset, and
        ' camera -00; the ?? matches any seconds.
        Dim still = Directory.GetFiles(Path.Combine(rec.Root, "still"), "bus12-20091030-1330??-00.jpg").Single()
        Using img = Drawing.Image.FromFile(still)
            ' Checks that the file's contents are JPEG, not just that it has a .jpg name.
            Assert.Equal(Drawing.Imaging.ImageFormat.Jpeg, img.RawFormat)
        End Using
    End Sub

    <Fact>
    Public Sub CopyPutsTheSelectedClipsFilesOnTheClipboard()
        ' Clears any row a repaint selected, so that only bus12's row is selected.
        f.lstFiles.SelectedItems.Clear()
        f.lstFiles.Items.Cast(Of ListViewItem).First(Function(i) CInt(i.Tag) = bus12.playlist_index).Selected = True
        ' The handler is called directly so menu_copy's enabled state is updated now.
        Invoke(f, "lstFiles_SelectedIndexChanged", f.lstFiles, EventArgs.Empty)
        Assert.True(f.menu_copy.Enabled)
        f.menu_copy.PerformClick()
        Dim files = CType(Clipboard.GetDataObject().GetData(DataFormats.FileDrop), String())
        ' The clipboard should hold every AVI path plus the .db and .smi files, compared by file
        ' name in sorted order.
        Dim expected = bus12.path_list.Concat({bus12.path_db, bus12.path_smi}).Select(Function(p) Path.GetFileName(p))
        Assert.Equal(expected.OrderBy(Function(p) p), files.Select(Function(p) Path.GetFileName(p)).OrderBy(Function(p) p))
    End Sub

End Class
