Imports System.Xml

''' <summary>
''' Each test registers its WhenShown handler before the call that opens the editor, so the handler
''' is already waiting when the editor appears; the handler does its work and then closes the
''' editor.
''' </summary>
Public Class ConfigEditorTests
    Inherits RecordingFixture

    Private ReadOnly cfg As String

    Public Sub New()
        ' The bus12 configuration in the fixture's recording; the save tests overwrite it or write
        ' a sibling beside it.
        cfg = Path.Combine(rec.Root, "config", "bus12.gsxcfg")
    End Sub

    ''' <summary>The user accepts the next Save As dialog's suggestion.</summary>
    Private Sub AcceptSaveDialog(ByVal editor As gsxconfig)
        ' The timer polls every 100 ms because the dialog only appears after the next button
        ' click, and that click does not return until the dialog is closed. Stopping on the first
        ' match means only one dialog is answered.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   ' The main form and the editor are visible too, and either
                                   ' could have an AcceptButton, so both are excluded to find only
                                   ' the newly shown dialog.
                                   Dim dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(d) d.Visible AndAlso d IsNot f AndAlso d IsNot editor AndAlso d.AcceptButton IsNot Nothing)
                                   If dialog Is Nothing Then Return
                                   timer.Stop()
                                   dialog.AcceptButton.PerformClick()
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>The user answers the next message box with this title.</summary>
    Private Sub Answer(ByVal title As String, ByVal button As String, ByVal asked As Action(Of String))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   ' The message box is found by its caption, so two boxes with
                                   ' the same title would be answered in the order they appear.
                                   Dim box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(d) d.Visible AndAlso d.Text = title)
                                   If box Is Nothing Then Return
                                   timer.Stop()
                                   ' The callback gets the title before the click, so a test can
                                   ' record that the question was really asked.
                                   asked(box.Text)
                                   ' Captions are compared without mnemonic ampersands, so "&Yes"
                                   ' matches "Yes".
                                   box.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = button).PerformClick()
                               End Sub
        timer.Start()
    End Sub

    Private Sub ClickCell(ByVal grid As MotionGrid, ByVal row As Integer, ByVal col As Integer)
        ' Clicks the centre of the cell. For example, with a grid 200 wide and 4 columns, column 2
        ' gives x = 2.5 × 200 / 4 = 125.
        Dim x = CInt((col + 0.5) * grid.grid.Width / grid.ncols), y = CInt((row + 0.5) * grid.grid.Height / grid.nrows)
        For Each name In {"grid_MouseDown", "grid_MouseUp"}
            ' A click is a press followed by a release, sent straight to the grid's private
            ' handlers by name.
            Invoke(grid, name, grid.grid, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        Next
    End Sub

    <Fact>
    Public Sub EditedValuesAreSavedAndReadBackWhenOpenedAgain()
        Dim shown As String = ""
        WhenShown(Of gsxconfig)(Sub(editor)
                                    ' Captures the editor exactly as it first opened, before this
                                    ' handler changes anything.
                                    shown = editor.Text & "|" & editor.ctl_busid.Text & "|" & editor.ctl_pulses_per_mile.Text & "|" & editor.ctl_timezone.Text & "|" & editor.MotionGrid1.on_bits
                                    Assert.Same(editor.MainMenu1, editor.Menu)
                                    editor.ctl_timezone.SelectedIndex = editor.ctl_timezone.FindStringExact("US/Eastern")
                                    ClickCell(editor.MotionGrid1, 1, 2)
                                    Assert.Contains("(Changed)", editor.Text)
                                    AcceptSaveDialog(editor)
                                    ' Both answerers must be armed before cmd_save is clicked,
                                    ' because the click blocks until the save dialog and the
                                    ' confirmation are answered.
                                    Answer("Save Configuration", "Yes", Sub(t) Return)
                                    editor.cmd_save.PerformClick()
                                End Sub)
        f.TabControl1.SelectedTab = f.TabPage2
        Pump()
        f.lstConfig.Items(0).Selected = True
        Invoke(f, "lstConfig_DoubleClick", f.lstConfig, EventArgs.Empty)
        ' Timezone, grid bits and pulses are those of the fixture's bus12 file as first opened.
        Assert.Equal("Configuration - bus12.gsxcfg|bus12|4000|US/Pacific|1", shown)

        Dim doc As New XmlDocument()
        doc.Load(cfg)
        Assert.Equal("US/Eastern", doc.SelectSingleNode("zalreto_config/timezone").InnerText)
        ' The grid started with on_bits 1, and clicking cell (1, 2) adds the bit 2^6, so 1 + 64 =
        ' 65 is saved.
        Assert.Equal(CStr(1 + 2 ^ 6), doc.SelectSingleNode("zalreto_config/motion_grid").InnerText)

        ' Opened again, from File > Open's path, the editor shows what was saved.
        WhenShown(Of gsxconfig)(Sub(editor)
                                    shown = editor.ctl_timezone.Text & "|" & editor.MotionGrid1.on_bits & "|" & editor.MotionGrid1.is_on(1, 2)
                                    editor.cmd_cancel.PerformClick()
                                End Sub)
        f.file_open({cfg})
        ' Reopening from the same path must show the saved timezone and the 65 bits, and cell (1,
        ' 2) must read as on.
        Assert.Equal("US/Eastern|65|True", shown)
    End Sub

    <Fact>
    Public Sub ChangedIdSavesUnderTheNewNameAndTheConfigListFollows()
        WhenShown(Of gsxconfig)(Sub(editor)
                                    editor.ctl_busid.Text = "bus99"
                                    AcceptSaveDialog(editor)
                                    editor.cmd_apply.PerformClick()
                                    ' Apply saves without closing the editor, so the title must
                                    ' already have dropped its "(Changed)" mark before Cancel.
                                    Assert.DoesNotContain("(Changed)", editor.Text)
                                    editor.cmd_cancel.PerformClick()
                                End Sub)
        f.config_edit(cfg)
        Dim saved As New XmlDocument()
        saved.Load(Path.Combine(rec.Root, "config", "bus99.gsxcfg"))
        Assert.Equal("bus99", saved.SelectSingleNode("zalreto_config/busid").InnerText)
        ' The old bus12 file stays, and the list gains the new id. Sorting makes the check
        ' independent of list order.
        Assert.Equal({"bus12", "bus99"}, f.lstConfig.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t).ToArray())
    End Sub

    <Fact>
    Public Sub IdAndPulsesTakeOnlyAllowedKeys()
        WhenShown(Of gsxconfig)(Sub(editor)
                                    Dim allowed = Function(box As TextBox, c As Char)
                                                      Dim e As New KeyPressEventArgs(c)
                                                      ' Each box has its own key handler. Setting Handled
                                                      ' rejects the key, so the key is allowed when
                                                      ' Handled stays false.
                                                      Invoke(editor, If(box Is editor.ctl_busid, "BusIDKeyPress", "PulsesTxtBoxKeyPress"), box, e)
                                                      Return Not e.Handled
                                                  End Function
                                    Assert.True(allowed(editor.ctl_pulses_per_mile, "7"c))
                                    ' Backspace must stay allowed in the pulses box so the user
                                    ' can delete digits.
                                    Assert.True(allowed(editor.ctl_pulses_per_mile, ChrW(Keys.Back)))
                                    Assert.False(allowed(editor.ctl_pulses_per_mile, "x"c))
                                    Assert.True(allowed(editor.ctl_busid, "b"c))
                                    Assert.False(allowed(editor.ctl_busid, "/"c))
                                    Assert.False(allowed(editor.ctl_busid, "*"c))
                                    editor.cmd_cancel.PerformClick()
                                End Sub)
        f.config_edit(cfg)
    End Sub

    <Fact>
    Public Sub ClosingAChangedFileAsksAndNoLeavesTheFileAsItWas()
        ' Read before the editor opens, so the file can be compared byte for byte once the edit is
        ' abandoned.
        Dim before = File.ReadAllText(cfg)
        Dim asked As String = "", keptOpen As Boolean
        WhenShown(Of gsxconfig)(Sub(editor)
                                    editor.ctl_pulses_per_mile.Text = "123"
                                    ' Cancel in the question aborts the close, so the editor must
                                    ' still be visible. The second close then answers No, and the
                                    ' file must stay unchanged.
                                    Answer("Save Configuration", "Cancel", Sub(t) Return)
                                    editor.cmd_cancel.PerformClick()
                                    keptOpen = editor.Visible
                                    Answer("Save Configuration", "No", Sub(t) asked = t)
                                    editor.cmd_cancel.PerformClick()
                                End Sub)
        f.config_edit(cfg)
        Assert.True(keptOpen)
        Assert.Equal("Save Configuration", asked)
        Assert.Equal(before, File.ReadAllText(cfg))
    End Sub

End Class
