Public Class PlayTests
    Inherits RecordingFixture


    Public Sub New()
        ' The tests call clip_current themselves, as Timer1's repaint does.
        f.Timer1.Stop()
    End Sub

    Private Sub Mouse(ByVal name As String, ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        Invoke(f, name, f.graph_panel, New MouseEventArgs(button, 1, x, y, 0))
    End Sub

    <Fact>
    Public Sub SelectingAClipPlaysItAndTheTitleAndSelectionFollowThePlayer()
        Dim bus7 = VideoClipOf(f, "bus7")
        ' A click selects that row alone; a repaint may have selected the playing clip's row already.
        f.lstFiles.SelectedItems.Clear()
        f.lstFiles.Items.Cast(Of ListViewItem).First(Function(i) CInt(i.Tag) = bus7.playlist_index).Selected = True
        ' Mono may raise the list's SelectedIndexChanged later than a click does; hand it on now.
        Invoke(f, "lstFiles_SelectedIndexChanged", f.lstFiles, EventArgs.Empty)
        Assert.Equal(CInt(bus7.playlist_index), f.m_player.GetPlayListIndex())
        Assert.Same(bus7, f.clip_current())
        Assert.Equal("Zalratix Viewer - " & bus7.path(-1), f.Text)

        ' The player moves on to another clip: clip_current follows it in the title and the list.
        Dim bus12 = VideoClipOf(f, "bus12")
        f.m_player.SetPlayListIndex(CInt(bus12.playlist_index))
        f.m_player.SetPlayTime(12)
        Dim c = f.clip_current()
        Assert.Same(bus12, c)
        Assert.InRange(c.t - c.t0, 12, 13)
        Assert.Equal(CInt(bus12.playlist_index), CInt(f.lstFiles.SelectedItems(0).Tag))
        Assert.Contains(bus12.path(-1), f.Text)
    End Sub

    <Fact>
    Public Sub GraphMapsXToTimeForSeekDragAndStatus()
        Dim c = VideoClipOf(f, "bus12")
        Assert.True(c.x1 > c.x0)
        Dim y = CInt((c.y0 + c.y1) / 2)
        Dim quarter = CInt(c.x0 + (c.x1 - c.x0) / 4)
        Dim half = CInt(c.x0 + (c.x1 - c.x0) / 2)

        ' A click seeks to the time under the pointer.
        Mouse("graph_panel_MouseDown", MouseButtons.Left, half, y)
        Mouse("graph_panel_MouseUp", MouseButtons.Left, half, y)
        Assert.Equal(CInt(c.playlist_index), f.m_player.GetPlayListIndex())
        Dim expected = (half - c.x0) * (c.t1 - c.t0) / (c.x1 - c.x0)
        Assert.InRange(f.m_player.GetPlayTime(), expected - 0.5, expected + 1)

        ' A drag back to the quarter selects that span, earlier end first.
        Mouse("graph_panel_MouseDown", MouseButtons.Left, half, y)
        Mouse("graph_panel_MouseMove", MouseButtons.Left, quarter, y)
        Mouse("graph_panel_MouseUp", MouseButtons.Left, quarter, y)
        Dim t0 As Double = Field(f, "sel_t0"), t1 As Double = Field(f, "sel_t1")
        Assert.Equal(c.t0 + (quarter - c.x0) * (c.t1 - c.t0) / (c.x1 - c.x0), t0, 3)
        Assert.Equal(c.t0 + expected, t1, 3)
        Assert.Contains("Selected", f.m_player.StatusText)

        ' Moving over the graph shows the time there; a double click clears the selection.
        Mouse("graph_panel_MouseMove", MouseButtons.None, half, y)
        Assert.StartsWith("bus12" & vbLf & readable.readable_date(c.timezone_offset(c.t0 + expected)), f.m_player.StatusText)
        Invoke(f, "graph_panel_DblClk", f.graph_panel, EventArgs.Empty)
        Assert.False(CBool(Field(f, "sel_ok")))
    End Sub

    <Fact>
    Public Sub GraphScrollsAndRepaintsWhileADragIsHeldPastItsEdge()
        ' A narrower window leaves the graph wider than its panel.
        f.Width = 300
        Pump()
        Dim bar As HScrollBar = Field(f.graph_panel, "_image_scroll_x")
        Dim panel As Control = Field(f.graph_panel, "_image_panel")
        Assert.True(bar.Visible)
        Dim paints = 0
        AddHandler f.graph_panel.PanelPaintBG, Sub() paints += 1
        ' The captured pointer is held to the right of the panel; the auto-scroll timer moves on.
        Invoke(f.graph_panel, "image_panel_MouseMove", panel, New MouseEventArgs(MouseButtons.Left, 0, panel.Width + 20, 10, 0))
        Pump()
        paints = 0
        Invoke(f.graph_panel, "scroll_timer_Tick", panel, EventArgs.Empty)
        Pump()
        Assert.True(bar.Value > 0)
        Assert.True(paints > 0)
    End Sub

    <Fact>
    Public Sub SelectingASensorEventSeeksToIt()
        f.TabControl1.SelectedTab = f.TabPage3
        Pump()
        Dim item = f.lstSensor.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(3).Text = "5")
        item.Selected = True
        Invoke(f, "lstSensor_SelectedIndexChanged", f.lstSensor, EventArgs.Empty)
        Dim c = VideoClipOf(f, "bus12")
        Assert.Equal(CInt(c.playlist_index), f.m_player.GetPlayListIndex())
        Assert.InRange(f.m_player.GetPlayTime(), 40, 41)
    End Sub

    <Fact>
    Public Sub DeinterlacingGoesToThePlayerAndIsKeptForTheNextStart()
        f.menu_view_di_forced.PerformClick()
        Assert.Equal(1, f.m_player.DeinterlaceFilter)
        Assert.True(f.menu_view_di_forced.Checked)
        Assert.False(f.menu_view_di_off.Checked)
        Using g As main_form = StartMainForm(True)
            Assert.True(g.menu_view_di_forced.Checked)
            Assert.Equal(1, g.m_player.DeinterlaceFilter)
        End Using
        f.menu_view_di_automatic.PerformClick()
        Assert.Equal(255, f.m_player.DeinterlaceFilter)
    End Sub

End Class
