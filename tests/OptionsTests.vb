Imports Microsoft.Win32

''' <summary>
''' Uses the fixture's opened recording to check the options dialog, the about and update dialogs,
''' the support item and Exit; persisted options are checked with a second form started from saved
''' settings.
''' </summary>
Public Class OptionsTests
    Inherits RecordingFixture

    ''' <summary>
    ''' Bus12's clip as the fixture loaded it; IconAt reads its graph coordinates.
    ''' </summary>
    Private ReadOnly bus12 As VideoClip

    Public Sub New()
        bus12 = VideoClipOf(f, "bus12")
    End Sub

    ''' <summary>Whether the graph shows a sensor icon at this many seconds into bus12's clip.</summary>
    Private Function IconAt(ByVal secs As Double) As Boolean
        ' Maps seconds to x on the clip's linear scale: with x0=100 and x1=700 over 60 s, 10 s
        ' lands at 100+10*600/60=200.
        Dim x = CInt(bus12.x0 + secs * (bus12.x1 - bus12.x0) / (bus12.t1 - bus12.t0))
        ' Icons are drawn on the foreground image 8 px above the band's top y0, so a nonzero alpha
        ' there means an icon is present.
        Return CType(f.graph_panel.ImageFG, Drawing.Bitmap).GetPixel(x, CInt(bus12.y0) - 8).A <> 0
    End Function

    Private Function Box(ByVal dialog As form_options, ByVal label As String) As CheckBox
        ' Finds a sensor check box by its label among the sensors tab's controls.
        Return dialog.tab_options_sensors.Controls.OfType(Of CheckBox).First(Function(c) c.Text = label)
    End Function

    <Fact>
    Public Sub ChosenSensorsAreShownOnTheGraphAndKeptForTheNextStart()
        ' ALM (sensor 3) rises at 10 s and STP (sensor 5) at 40 s, and at first only ALM is
        ' displayed.
        Assert.True(IconAt(10))
        Assert.False(IconAt(40))
        ' Registered before the menu click, because the modal dialog keeps PerformClick from
        ' returning until it closes.
        WhenShown(Of form_options)(Sub(dialog)
                                       Assert.True(Box(dialog, "ALM").Checked)
                                       Box(dialog, "ALM").Checked = False
                                       Box(dialog, "STP").Checked = True
                                       dialog.cmd_ok.PerformClick()
                                   End Sub)
        f.mnu_options.PerformClick()

        ' After OK the icons swap: none at 10 s and an STP icon at 40 s.
        Assert.False(IconAt(10))
        Assert.True(IconAt(40))
        ' The map's markers follow the chosen sensors from the next load.
        f.file_open({rec.Root})
        ' The reload reads the new choices, so bus12's map markers hold only sensor 5.
        Dim c = VideoClipOf(f, "bus12")
        Assert.Equal({5}, c.m_markerCoord.Take(c.m_nCoords).Select(Function(m) m.sensorName).ToArray())
        ' A display_bar of 0 marks sensor 3 as hidden.
        Assert.Equal(0, bus12.sensors(bus12.sensor_index("3")).display_bar)
        ' The first saved sensor entry under the options key records sensor 3 as hidden.
        Dim key = Registry.CurrentUser.OpenSubKey(f.options_key() & "\sensor_display_0")
        Assert.Equal("3", key.GetValue("name"))
        Assert.Equal(0, CInt(key.GetValue("display_bar")))

        ' A fresh form restores the templates with entry 0 hidden and entry 1 shown.
        Using g As main_form = StartMainForm(True)
            Assert.Equal(0, g.sensor_template(0).display_bar)
            Assert.NotEqual(0, g.sensor_template(1).display_bar)
        End Using
    End Sub

    <Fact>
    Public Sub CancelLeavesTheOptionsAsTheyWere()
        WhenShown(Of form_options)(Sub(dialog)
                                       Box(dialog, "ALM").Checked = False
                                       dialog.ctl_sensor_ignore.Checked = True
                                       ' Any change enables Apply, which shows the dialog
                                       ' registered the edits before Cancel dropped them.
                                       Assert.True(dialog.cmd_apply.Enabled)
                                       dialog.cmd_cancel.PerformClick()
                                   End Sub)
        f.mnu_options.PerformClick()
        ' After Cancel, ALM is still shown, sensor_ignore is still off and the 10 s icon is still
        ' drawn.
        Assert.NotEqual(0, f.sensor_template(0).display_bar)
        Assert.False(f.sensor_ignore)
        Assert.True(IconAt(10))
    End Sub

    <Fact>
    Public Sub FrameSizesComeFromTheSystemFoldersIniForCodec601()
        Dim sys = Path.Combine(rec.Root, "system")
        Directory.CreateDirectory(sys)
        ' The Frames line in DECODE lists the sizes the video tab offers.
        File.WriteAllText(Path.Combine(sys, "dbuzz601.ini"), "[DECODE]" & vbLf & "Frames=352,704" & vbLf)
        ' Points the form at the temporary system folder that holds this INI.
        Environment.SetEnvironmentVariable("ZALRATIX_SYSTEM_DIR", sys)
        ' With the codec-601 flag, the video tab builds its size buttons from the INI.
        f.product_flags &= ", codec-601"
        ' The current size preselects the matching button.
        f.modriff_size = 352
        WhenShown(Of form_options)(Sub(dialog)
                                       ' The prototype button is a template, so it is left out of
                                       ' the offered sizes.
                                       Dim sizes = dialog.tab_options_video.Controls.OfType(Of RadioButton).Where(Function(r) r IsNot dialog.ctl_modriff_size_proto).ToArray()
                                       Assert.Equal({"352", "704"}, sizes.Select(Function(r) r.Text).ToArray())
                                       Assert.True(sizes(0).Checked)
                                       sizes(1).Checked = True
                                       dialog.cmd_ok.PerformClick()
                                   End Sub)
        f.mnu_options.PerformClick()
        Assert.Equal(704, f.modriff_size)
    End Sub

    <Fact>
    Public Sub AboutAndUpdatesShowTheProduct()
        Dim about As String = "", update As String = ""
        WhenShown(Of form_about)(Sub(dialog)
                                     about = dialog.Text & " / " & dialog.lbl_copyright.Text
                                     dialog.button_ok.PerformClick()
                                 End Sub)
        f.menu_about.PerformClick()
        Assert.Equal("About Zalratix Viewer / Copyright 2003-2012 Zalratix", about)
        WhenShown(Of form_update)(Sub(dialog)
                                      update = dialog.Text
                                      dialog.button_cancel.PerformClick()
                                  End Sub)
        f.menu_update.PerformClick()
        Assert.Equal("Zalratix Viewer Updates", update)
    End Sub

    <Fact>
    Public Sub CustomerSupportOpensTheSupportAddressThroughTheDesktop()
        Dim opened = Path.Combine(rec.Root, "opened.txt")
        Dim browser = Path.Combine(rec.Root, "browser.sh")
        ' A shell script named in BROWSER writes its first argument into opened.txt.
        File.WriteAllText(browser, "#!/bin/sh" & vbLf & "echo ""$1"" > '" & opened & "'" & vbLf)
        Process.Start("chmod", "+x " & browser).WaitForExit()
        Environment.SetEnvironmentVariable("BROWSER", browser)
        ' The support item's visibility is set when the Help menu pops up.
        GetType(MenuItem).GetMethod("OnPopup", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f.menu_help, {EventArgs.Empty})
        Assert.True(f.mnu_support.Visible)
        f.mnu_support.PerformClick()
        ' The browser runs as a separate process, so the output is polled up to 100 times at 50
        ' ms, about 5 s in all.
        For i = 1 To 100
            If File.Exists(opened) AndAlso File.ReadAllText(opened) <> "" Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Assert.Equal("https://www.example.com/support", File.ReadAllText(opened).Trim())
    End Sub

    <Fact>
    Public Sub ExitSavesTheOptionsAndCloses()
        f.sensor_ignore = True
        ' Exit saves the options before closing, so the form ends up disposed and a new form reads
        ' sensor_ignore as True.
        f.menu_exit.PerformClick()
        Assert.True(f.IsDisposed)
        Using g As main_form = StartMainForm(True)
            Assert.True(g.sensor_ignore)
        End Using
    End Sub

End Class
