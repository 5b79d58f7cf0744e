' Code-behind for the main window. It turns mouse work on the timeline graph into a time selection
' and playback position, draws labels, the selection and a play cursor on that graph, and reports
' clip and selection details in the player's status text. It also gathers a selection's files for
' copy and drag-drop, and runs the save dialogs that check target files before a still or clip
' export. The fields sel_t0, sel_t1, sel_busid, sel_c0 and sel_c1 are shared by these handlers.
' MouseDown must run before MouseMove and MouseUp use them, and GatherCameras must fill
' sel_cameras before SaveAsEx reads it.
Imports System.IO
Imports System.Text.RegularExpressions
Imports AxGLPlayerCtlLib

Partial Public Class main_form
    Inherits System.Windows.Forms.Form

    Public Sub graph_draw_cursor(ByRef gr As System.Drawing.Graphics)
        If gr Is Nothing Then Return

        ' clip_current also syncs the window title and the file list to the player, so each cursor
        ' repaint refreshes them too.
        Dim c As VideoClip = clip_current()
        If c Is Nothing Then Exit Sub

        Dim pen As New System.Drawing.Pen(System.Drawing.Color.Yellow, 2)

        ' Any exception while placing or drawing the line is swallowed, so that frame simply has
        ' no cursor.
        Try
            Dim curspos As Long
            ' A clip with no time span pins the cursor to its left edge and avoids dividing by
            ' zero.
            If c.t1 <= c.t0 Then
                curspos = c.x0
            Else
                ' Linear map from time to pixels: with x0=100, x1=300, t0=0, t1=10 and t=5, the
                ' cursor lands at x=200.
                curspos = c.x0 + (c.t - c.t0) * (c.x1 - c.x0) / (c.t1 - c.t0)
            End If

            ' The line spans the clip's row from just under its top edge to its bottom edge.
            gr.DrawLine(pen, CType(curspos, Single), CType(c.y0 + 1, Single), CType(curspos, Single), CType(c.y1, Single))
        Catch e As Exception

        End Try
        ' The pen is released on every path that gets past the two early returns.
        pen.Dispose()
    End Sub

    Public Sub graph_draw_label(ByRef gr As System.Drawing.Graphics)
        If gr Is Nothing Then Return

        Dim c As VideoClip = clip_current()
        If c Is Nothing Then Exit Sub

        Dim font As New System.Drawing.Font("Arial", 8)
        Dim brush As New System.Drawing.SolidBrush(System.Drawing.Color.White)

        ' Drawing at the horizontal scroll offset keeps each bus label at the left edge of the
        ' visible area while the graph scrolls.
        Dim x As Long = graph_panel.image_scroll_x.Value

        Dim bus As BusVideos
        For Each bus In bus_clips
            Try
                ' Each bus is labelled 14 pixels above the bottom of its clip at index 1. A bus
                ' with no such clip throws, and the catch skips only its label.
                Dim clip As VideoClip = bus.clips(1)
                gr.DrawString(bus.busid, font, brush, x, clip.y1 - 14)
            Catch e As Exception

            End Try
        Next
        font.Dispose()
        brush.Dispose()
    End Sub

    Public Sub update_graph()
        graph_draw()

    End Sub

    ''' <summary>
    ''' Estimates the playing time and byte size covered by [sel_t0, sel_t1] on the bus in
    ''' sel_busid. Both results go out through the ByRef parameters and are zeroed first.
    ''' </summary>
    Public Sub sel_size(ByVal sel_t0 As Double, ByVal sel_t1 As Double, ByRef sel_dt As Double, ByRef sel_ds As Double)
        Dim i0 As Double = 0
        Dim total_size As Double = 0
        Dim total_time As Double = 0
        sel_ds = 0  ' clear out size side effect
        sel_dt = 0  ' clear out time side effect
        Dim temp As Double

        ' Swaps the bounds so they may arrive in either order. The caller's values are not
        ' changed, because they are passed ByVal.
        If sel_t1 < sel_t0 Then
            temp = sel_t1
            sel_t1 = sel_t0
            sel_t0 = temp
        End If

        Dim bus As BusVideos
        For Each bus In bus_clips
            Dim clip As VideoClip
            For Each clip In bus.clips
                ' Only clips that overlap the selection count. A clip that just touches an end,
                ' with t0 equal to sel_t1, still counts.
                If (sel_busid = clip.busid) And Not (clip.t0 > sel_t1 Or clip.t1 < sel_t0) Then
                    ' calculate restricted interval for this clip
                    Dim t0 As Double = IIf(sel_t0 > clip.t0, sel_t0, clip.t0)
                    ' Clips the selection to this clip, so time outside any clip, such as gaps
                    ' between files, adds nothing to sel_dt.
                    Dim t1 As Double = IIf(sel_t1 < clip.t1, sel_t1, clip.t1)

                    sel_dt = sel_dt + t1 - t0
                    ' i0 sums whole clip durations and total_size sums whole file sizes, giving an
                    ' average bytes-per-second rate across the touched clips.
                    i0 += clip.t1 - clip.t0
                    total_size += clip.file_size
                End If
            Next clip
        Next bus

        If total_size > 0 Then
            ' Scales the average rate by the selected time. With one 10 s clip of 100 bytes and a
            ' selection from 5 s to 12 s, sel_dt=5, i0=10 and sel_ds=50.
            sel_ds = sel_dt * total_size / i0
        End If
    End Sub

    Public Sub player_status(ByVal text As String)
        If Me.m_player IsNot Nothing Then
            Me.m_player.SetStatusText(text)
        End If
    End Sub

    ''' <summary>
    ''' Builds the bus id line and a date-and-time line for moment t, shifted by the clip's own
    ''' timezone offset.
    ''' </summary>
    Public Function player_status_text_clip(ByVal c As VideoClip, ByVal t As Double) As String
        Dim str As String = ""
        str += c.busid + vbLf
        str += readable.readable_date(c.timezone_offset(t))
        str += " " + readable.readable_time(c.timezone_offset(t))
        str += vbLf

        Return str
    End Function

    Public Function player_status_text_sel(ByVal sel_dt As Double, ByVal sel_ds As Double) As String
        Dim str As String = ""

        ' Gives an empty string when the selection covers no clip time, so the status then shows
        ' only the clip lines.
        If sel_dt > 0 Then
            str += "Selected " + readable.readable_duration(sel_dt) + " " + readable.readable_bytes(sel_ds)
            str += vbLf
        End If

        Return str
    End Function

    Private Sub graph_panel_DblClk(ByVal sender As Object, ByVal e As System.EventArgs) Handles graph_panel.PanelDblClk
        ' Releases the capture that MouseDown took. Setting both times to the -1 sentinel also
        ' disables the save items in menu_sel_Popup, because the two values become equal.
        graph_panel.Capture = False

        ' clear selection
        sel_ok = False
        sel_t0 = -1
        sel_t1 = -1
    End Sub

    Private Sub graph_panel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles graph_panel.PanelMouseMove
        Dim x As Integer = e.X
        Dim y As Integer = e.Y

        ' The time at the pointer is written into the clip's t. clip_current overwrites it from
        ' the player on the next repaint.
        Dim c As VideoClip = clip_by_xy(x, y)

        Try
            If c Is Nothing Then
                player_status("")
                Return
            End If

            ' Inverse of the cursor mapping: with x0=100, x1=300, t0=0 and t1=10, a pointer at
            ' x=250 gives t=7.5.
            If c.x1 > c.x0 Then
                c.t = c.t0 + (x - c.x0) * (c.t1 - c.t0) / (c.x1 - c.x0)
            Else
                c.t = c.t0
            End If

            ' Dragging with the left button extends the selection end and scrubs playback to the
            ' pointer. Hovering only updates the status text.
            If e.Button = Windows.Forms.MouseButtons.Left Then
                sel_ok = True
                sel_t1 = c.t
                sel_c1 = c

                ' play the clip
                play_index(c.playlist_index, c.t - c.t0)
            End If

            ' update status
            Dim str As String
            str = ""
            str += player_status_text_clip(c, c.t)

            ' sel_ok only turns true once a drag has moved, so a single click shows no selected
            ' size.
            If sel_ok Then
                Dim sel_ds As Double
                Dim sel_dt As Double
                sel_size(sel_t0, sel_t1, sel_dt, sel_ds)

                str += player_status_text_sel(sel_dt, sel_ds)
            End If
            player_status(str)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub graph_panel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles graph_panel.PanelMouseDown
        Dim x As Integer = e.X
        Dim y As Integer = e.Y

        ' Only the left button starts a selection. The right button is handled in MouseUp, where
        ' it opens the context menu.
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub

        ' take mouse
        graph_panel.Capture = True

        ' break out of running
        Me.pause_push()

        ' assume click on new selection
        Try
            ' A press outside every clip leaves the previous selection fields untouched.
            Dim clip As VideoClip = clip_by_xy(x, y)
            If clip Is Nothing Then Exit Sub

            ' start new selection
            If clip.x1 > clip.x0 Then
                sel_t0 = clip.t0 + (x - clip.x0) * (clip.t1 - clip.t0) / (clip.x1 - clip.x0)
            Else
                sel_t0 = clip.t0
            End If
            ' Starts a fresh selection. sel_t1=-1 marks that there is no second point yet, and
            ' sel_busid ties sel_size and GatherCameras to this bus.
            sel_ok = False
            sel_t1 = -1
            sel_busid = clip.busid
            sel_c0 = clip
            sel_c1 = Nothing
        Catch ex As Exception

        End Try
    End Sub

    Private Sub graph_panel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles graph_panel.PanelMouseUp
        Dim x As Integer = e.X
        Dim y As Integer = e.Y

        ' A right click with no dragged end discards the half-made selection before the menu
        ' opens, so the menu sees no valid selection.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' clean up empty selection
            If sel_t1 < 0 Then
                sel_ok = False
                sel_t0 = -1
                sel_t1 = -1
                sel_c0 = Nothing
                sel_c1 = Nothing
            End If
            menu_sel.Show(graph_panel, graph_panel.PointToClient(graph_panel.PointToScreen(New Point(x, y))))
            Return
        End If

        ' pause_pop runs only for the left button, which pairs it with the pause_push in
        ' MouseDown. That push also happens only for the left button.
        If e.Button <> Windows.Forms.MouseButtons.Left Then
            Return
        End If

        ' un-pause if paused
        pause_pop()

        ' A negative sel_t0 means the press missed every clip, so there is nothing to play.
        If sel_t0 >= 0 Then
            Dim t As Double
            Dim c As VideoClip

            t = sel_t0
            c = sel_c0
            graph_panel.Capture = False

            ' end of selection; normalize start and end
            If sel_t1 <> -1 Then
                ' t1 is actually click #2
                If sel_t1 < sel_t0 Then
                    ' switch if reversed with second espect to t0
                    t = sel_t1
                    sel_t1 = sel_t0
                    sel_t0 = t

                    c = sel_c1
                    sel_c1 = sel_c0
                    sel_c0 = c
                End If

                ' Under reverse play, the later end is where playback should begin.
                If Me.m_player.GetPlaySpeed() < 0 Then
                    ' playing reversed; want cursor at starting (end) point
                    t = sel_t1
                    c = sel_c1
                End If
            End If

            ' play the selected area
            play_index(c.playlist_index, t - c.t0)
        End If
    End Sub

    Private Sub graph_panel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles graph_panel.PanelMouseLeave
        graph_panel.Capture = False
        ' release mouse if we leave the area
    End Sub

    Private Sub graph_panel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles graph_panel.PanelMouseEnter
    End Sub

    ''' <summary>
    ''' play_restart and play both just call PlayStart, and do nothing while no player exists.
    ''' </summary>
    Public Sub play_restart()
        If Me.m_player IsNot Nothing Then
            Me.m_player.PlayStart()
        End If
    End Sub

    Public Sub play()
        If Me.m_player IsNot Nothing Then
            Me.m_player.PlayStart()
        End If
    End Sub

    Private Sub lstConfig_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstConfig.DoubleClick
        Dim lst As ListView = CType(sender, ListView)
        ' Each config list item's Tag holds the file path that config_edit opens.
        Dim path As String = CType(lst.SelectedItems(0).Tag, String)

        ' launch editor
        Me.config_edit(path)
    End Sub

    Public Sub config_edit(ByVal path As String)
        ' Playback is paused for the whole modal editor. pause_pop runs even when config_load
        ' fails, so the pair stays balanced.
        Me.pause_push()
        Dim dlg As New gsxconfig(Me)
        If dlg.config_load(path) Then
            dlg.ShowDialog()
        End If
        Me.pause_pop()
    End Sub


    Private Sub lstSensor_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSensor.SelectedIndexChanged
        If lstSensor.SelectedItems.Count <= 0 Then Exit Sub

        ' The Tag holds an index and a time joined by a null character. For example, "3", then a
        ' null, then "12.5" plays clip 3 at absolute time 12.5.
        Dim key As String = CType(lstSensor.SelectedItems(0).Tag, String)
        Dim i0 As Integer = key.IndexOf(ControlChars.NullChar)

        Dim index As Integer = CType(key.Substring(0, i0), Integer)
        Dim t As Double = CType(key.Substring(i0 + 1), Double)

        Dim c As VideoClip = clip_by_index(index)
        If c Is Nothing Then Exit Sub
        play_index(c.playlist_index, t - c.t0)
    End Sub

    Private Sub graph_panel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles graph_panel.Resize
        update_graph()
    End Sub


    ''' <summary>
    ''' Collects every file behind the selected list items, and hands them to clip_available as a
    ''' file-drop data object for copy and drag-drop.
    ''' </summary>
    Public Sub list_clips_available(ByVal lst As System.Windows.Forms.ListView)
        If lst.SelectedItems.Count <= 0 Then Exit Sub

        ' get list of linked files
        Dim dataobject As DataObject
        Dim i, j As Integer
        Dim linked As String
        ' Starts as an empty array, and each ReDim Preserve grows it by one slot.
        Dim uris(-1) As String
        For i = 0 To lst.SelectedItems.Count - 1
            Dim clip As VideoClip = clip_by_index(CType(lst.SelectedItems(i).Tag, Integer))

            If clip IsNot Nothing Then
                For j = 0 To UBound(clip.path_list)
                    ReDim Preserve uris(UBound(uris) + 1)
                    uris(UBound(uris)) = clip.path(j)

                    ' Swaps only the final extension, so a path ending in cam1.avi looks for
                    ' cam1.db next to it. The .smi lookup below works the same way.
                    linked = Regex.Replace(clip.path(j), "\.\w+$", ".db")
                    If File.Exists(linked) Then
                        ReDim Preserve uris(UBound(uris) + 1)
                        uris(UBound(uris)) = linked
                    End If

                    linked = Regex.Replace(clip.path(j), "\.\w+$", ".smi")
                    If File.Exists(linked) Then
                        ReDim Preserve uris(UBound(uris) + 1)
                        uris(UBound(uris)) = linked
                    End If

                Next j
            End If
        Next i

        ' When nothing is gathered, clip_available is not called, so the data object stored
        ' earlier stays in place.
        If uris.Length > 0 Then
            dataobject = New DataObject()
            dataobject.SetData(DataFormats.FileDrop, False, uris)
            Me.clip_available(dataobject)
        End If
    End Sub

    Private Sub lstFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFiles.SelectedIndexChanged
        Dim lst As ListView = CType(sender, ListView)
        list_clips_available(lst)

        ' lstFiles_ignore is raised by clip_select. A selection made by code to follow the player
        ' therefore does not restart playback, although the linked-file list above is still
        ' rebuilt.
        If Me.lstFiles_ignore Or lst.SelectedItems.Count <= 0 Then Exit Sub

        Dim merged_selected As VideoClip = clip_by_index(m_player.GetPlayListIndex)
        ' Clicking the item that is already playing keeps the current position instead of jumping
        ' back to its start.
        If merged_selected IsNot Nothing AndAlso CType(lstFiles.SelectedItems(0).Tag, Integer) = merged_selected.playlist_index Then Exit Sub

        Dim c As VideoClip = clip_by_index(CType(lst.SelectedItems(0).Tag, Long))
        If c Is Nothing Then Exit Sub

        play_index(c.playlist_index, 0)
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' A periodic repaint that makes the foreground paint redraw the cursor at the player's
        ' current time.
        Me.graph_panel.Invalidate()
    End Sub

    ''' <summary>
    ''' get currently active clip.  Use GetPlayListIndex().  title set here.
    ''' </summary>
    ''' <returns>The currently active video clip</returns>
    Public Function clip_current() As VideoClip
        Dim c As VideoClip = Nothing
        Dim title As String = Me.product_name

        ' The title falls back to the product name alone when there is no player or no current
        ' clip.
        If m_player IsNot Nothing Then
            Try
                c = clip_by_index(m_player.GetPlayListIndex)
                If c IsNot Nothing Then
                    title += " - " + c.path(-1)
                    ' The player gives time relative to the clip's start. Adding t0 makes it
                    ' absolute, in the same scale as t0 and t1 used by the graph.
                    c.t = m_player.GetPlayTime  ' subsecond accuracy
                    c.t = c.t0 + c.t   ' to absolute time
                    c.default_path_index = m_player.GetMainVideoIndex

                    ' Reselects the list item only when it differs from the playing clip, which
                    ' avoids a needless selection-change event on every repaint.
                    If lstFiles.SelectedItems.Count > 0 AndAlso CType(lstFiles.SelectedItems(0).Tag, Integer) = c.playlist_index Then
                    Else
                        clip_select(c)
                    End If
                End If
            Catch ex As Exception

            End Try
        End If

        ' Assigns the title only when it changes, so the window caption isn't rewritten on every
        ' timer tick.
        If Me.Text <> title Then
            Me.Text = title
        End If

        Return c

    End Function

    Public Sub clip_select(ByVal c As VideoClip)
        If c Is Nothing Then Exit Sub

        Dim item As ListViewItem
        For Each item In lstFiles.Items
            If CType(item.Tag, Integer) = c.playlist_index Then
                ' The flag must be set before the selection changes and cleared after. Otherwise
                ' lstFiles_SelectedIndexChanged would treat this as a user click and call
                ' play_index.
                lstFiles_ignore = True
                lstFiles.SelectedItems.Clear()
                item.Selected = True
                lstFiles_ignore = False
                Exit For
            End If
        Next
    End Sub

    Private Sub menu_update_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_update.Click
        Dim dlg As New form_update(Me)
        dlg.ShowDialog()
    End Sub

    Private Sub menu_exit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_exit.Click
        Me.Close()
    End Sub

    Private Sub graph_panel_Paint_bg(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles graph_panel.PanelPaintBG
        Dim gr As System.Drawing.Graphics = e.Graphics
        ' Both paint layers are skipped until graph_bg exists. The background layer holds the
        ' labels and selection, and the foreground layer holds the cursor.
        If graph_bg Is Nothing Then Exit Sub

        Me.graph_draw_label(gr)

        Me.graph_draw_selection(gr)
    End Sub

    Private Sub graph_panel_Paint_fg(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles graph_panel.PanelPaintFG
        Dim gr As System.Drawing.Graphics = e.Graphics
        If graph_bg Is Nothing Then Exit Sub

        Me.graph_draw_cursor(gr)
    End Sub


    Private Sub lstFiles_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstFiles.DragDrop

        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())
            file_open(files)

        End If
    End Sub

    Private Sub lstFiles_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstFiles.DragEnter

        ' Drops are refused while m_bDraggingClips is set, so files dragged out of this list
        ' cannot be dropped back onto it and reopened.
        If e.Data.GetDataPresent(DataFormats.FileDrop) And Not m_bDraggingClips Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub menu_about_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_about.Click
        Dim dlg As New form_about(Me)
        dlg.ShowDialog()
    End Sub

    Private Sub lstSensor_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstSensor.ColumnClick
        Dim col As Integer = e.Column

        ' map nickname to sort-key column number
        Select Case e.Column
            Case 0
                col = 3
            Case 1
                col = 4
            Case 2
                col = 2
        End Select

        Dim compare As compare_cols = lstSensor.ListViewItemSorter
        ' The first click installs an ascending sorter. Clicking another column keeps the current
        ' direction, and clicking the same column again flips it.
        If compare Is Nothing Then
            lstSensor.ListViewItemSorter = New compare_cols(col, True)
            Return
        End If

        If compare.m_col <> col Then
            compare.m_col = col
            lstSensor.Sort()
            Return
        End If

        ' reverse sort
        compare.m_asc = Not compare.m_asc
        lstSensor.Sort()
    End Sub

    ''' <summary>
    ''' Asks for a .jpg target and loops until the user either cancels or confirms a usable path.
    ''' The chosen path goes back through file_path, and the result is True only when saving may go
    ''' ahead.
    ''' </summary>
    Public Function SaveAs(ByRef file_path As String) As Boolean
        ' Get a file name to save the file to from the user.
        Dim ret As Boolean = False  ' Assume the worst.

        ' Create a Save dialog box and show it.
        Dim saveFileDialog1 As Windows.Forms.SaveFileDialog = New Windows.Forms.SaveFileDialog()

        Do While (True)
            saveFileDialog1.ValidateNames = True
            saveFileDialog1.InitialDirectory = Path.GetDirectoryName(file_path)
            saveFileDialog1.FileName = Path.GetFileName(file_path)
            saveFileDialog1.OverwritePrompt = False
            If saveFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                ret = False
                Exit Do
            End If

            ' The test is case-sensitive, so "shot.JPG" becomes "shot.JPG.jpg".
            If Not (saveFileDialog1.FileName.EndsWith(".jpg") Or saveFileDialog1.FileName.EndsWith(".jpeg")) Then
                saveFileDialog1.FileName += ".jpg"
            End If

            ' Now get the file name and see if we may write to it.
            file_path = saveFileDialog1.FileName
            If (Len(file_path) <= 0) Then
                ' Path is NULL, user canceled.
                ret = False ' Don't save the file
                Exit Do
            End If
            Dim Ans As Microsoft.VisualBasic.MsgBoxResult
            ' Get announcement for MsgBox call.
            Dim Announce As String = ""
            Dim Icon As Microsoft.VisualBasic.MsgBoxStyle = Microsoft.VisualBasic.MsgBoxStyle.YesNoCancel
            ' VBut combines the YesNoCancel and YesNo button bits. Masking Icon with it below
            ' keeps only the button choice, so read-only and directory targets get OK/Cancel and
            ' the others get Yes/No/Cancel.
            Dim VBut As Microsoft.VisualBasic.MsgBoxStyle = Microsoft.VisualBasic.MsgBoxStyle.YesNoCancel Or Microsoft.VisualBasic.MsgBoxStyle.YesNo
            Dim Attr As Microsoft.VisualBasic.FileAttribute
            Try
                ' A missing file counts as "nothing to overwrite". Any other error ends with
                ' False. Mono answers 0 for a plain file, so the Archive bit that Windows gives it
                ' marks that the file exists.
                Attr = GetAttr(file_path) Or FileAttribute.Archive ' Get the file's attributes.
            Catch ex As System.IO.FileNotFoundException
                Attr = 0  ' no such file
            Catch e As System.Exception
                ret = False  ' not allowed
                Exit Do
            End Try

            ' Check for the ReadOnly attribute.
            If Attr = 0 Then
                ' No such file; nothing to overwrite.
                ret = True
                Exit Do
            ElseIf (Attr And Microsoft.VisualBasic.FileAttribute.ReadOnly) Then
                Announce = "That file is read-only.  Please choose a different file."
                Icon = Microsoft.VisualBasic.MsgBoxStyle.OkCancel
            ElseIf (Attr And Microsoft.VisualBasic.FileAttribute.System) Then
                Announce = "That is a system file.  Do you really want to overwrite it?"
            ElseIf (Attr And Microsoft.VisualBasic.FileAttribute.Directory) Then
                Announce = "That file is a directory.  Please choose a different file."
                Icon = Microsoft.VisualBasic.MsgBoxStyle.OkCancel
            ElseIf (Attr <> 0) Then
                Announce = "That file already exists.  Do you want to overwrite it?"
            End If

            Ans = Microsoft.VisualBasic.MsgBox(Announce, Icon And VBut, "Save File As")

            ' Yes accepts the path and Cancel gives up. OK and No fall through, and the loop shows
            ' the save dialog again.
            Select Case Ans
                Case Microsoft.VisualBasic.MsgBoxResult.Yes
                    ret = True
                    Exit Do
                Case Microsoft.VisualBasic.MsgBoxResult.Cancel
                    ret = False
                    Exit Do
                Case Microsoft.VisualBasic.MsgBoxResult.Ok
                Case Microsoft.VisualBasic.MsgBoxResult.No
            End Select
        Loop

        Return ret
    End Function

    ''' <summary>
    ''' Rebuilds sel_cameras with one entry per camera name found in the files of the selected bus's
    ''' clips that overlap the selection. nCurrent marks which camera number counts as current.
    ''' </summary>
    Public Function GatherCameras(ByVal nCurrent As Integer) As Boolean
        Dim raw_current As Boolean = False

        sel_cameras.Clear()
        For Each bus As BusVideos In bus_clips
            If bus.busid = sel_busid Then
                For Each clip As VideoClip In bus.clips
                    If (Not (clip.t0 > sel_t1 Or clip.t1 < sel_t0)) Then
                        Dim pathIndex As Integer
                        For pathIndex = 0 To UBound(clip.path_list)
                            Dim delim As Integer = 0
                            Dim match As Match = clip.parse_path(pathIndex, delim)
                            Dim cam As String
                            ' A path that does not match the naming pattern is filed under the
                            ' empty camera name and always counts as current.
                            If match.Success Then
                                cam = match.Groups("camera").Value
                                raw_current = (nCurrent = CType(cam, Double))
                            Else
                                cam = ""
                                raw_current = True
                            End If
                            Dim camera As Camera = Nothing
                            ' A failed keyed lookup falls into the catch, which adds the camera.
                            ' The first clip seen for each name fixes its path index, flag and
                            ' delim, and later duplicates are ignored.
                            Try
                                camera = sel_cameras(cam)
                            Catch
                                sel_cameras.Add(New Camera(pathIndex, cam, raw_current, delim), cam)
                            End Try
                        Next pathIndex
                    End If
                Next clip
            End If
        Next bus
        Return sel_cameras.Count > 0
    End Function

    Public Function SaveAsEx(ByVal file_path As String) As Boolean
        Dim sel_ds As Double
        Dim sel_dt As Double

        ' Only sel_ds is used here, as the size estimate shown in the dialog. GatherCameras must
        ' have filled sel_cameras already, because item 1 is read next.
        Me.sel_size(sel_t0, sel_t1, sel_dt, sel_ds)
        Dim ret As Boolean
        Dim dir As String = Path.GetDirectoryName(file_path)

        Dim camera As Camera = CType(sel_cameras(1), Camera)
        Dim file_name As String
        ' Strips the numbering that the first camera's convention adds, so the user edits a bare
        ' base name. For example, "03_trip" becomes "trip" and "trip-02" becomes "trip".
        Select Case camera.GetNamingConvention()
            Case Camera.NamingConvention.NUMERIC_LONG, Camera.NamingConvention.NUMERIC
                file_name = Regex.Replace(Path.GetFileNameWithoutExtension(file_path), "^[0-9]{1,2}_", "")
            Case Camera.NamingConvention.NUMERIC_SUFFIXED_LONG, Camera.NamingConvention.NUMERIC_SUFFIXED
                file_name = Regex.Replace(Path.GetFileNameWithoutExtension(file_path), "-[0-9]{2}$", "")
            Case Else
                file_name = Path.GetFileNameWithoutExtension(file_path)
        End Select
        Dim save_path As String
        Dim dlg As New SaveFileDialogEx(Me)

        dlg.SetValidateNames(True)
        dlg.SetOverwritePrompt(False)
        dlg.SetFile(file_name)
        dlg.SetInitialDirectory(dir)
        dlg.SetAvail(sel_cameras)
        dlg.SetClipSize(sel_ds)

        ' Each pass shows the dialog and checks every selected camera's target. A Cancel anywhere
        ' ends the loop with False.
        Do
            ret = False
            If dlg.ShowDlg() <> Microsoft.VisualBasic.MsgBoxResult.Ok Then Exit Do ' Cancel pressed; we're done.
            save_path = dlg.GetFile()
            If (Len(save_path) <= 0) Then
                ' Path is empty, invalid. . . maybe user canceled.
                If (MsgBoxResult.Cancel = MsgBox("The chosen path or file is invalid. Please choose a different file.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Save As")) Then Exit Do
            Else
                ' Now get the file name and see if we may write to it. 
                file_name = Path.GetFileNameWithoutExtension(save_path)
                dir = Path.GetDirectoryName(save_path)
                Dim Attr As Microsoft.VisualBasic.FileAttribute = 0
                Dim cSelected As Integer = 0
                ' Each selected camera is given the chosen base name and folder. Its own video
                ' path is then checked for an existing file.
                For Each camera In sel_cameras
                    If camera.IsSelected() Then
                        cSelected += 1
                        camera.SetName(file_name)
                        camera.SetPath(dir)
                        Try
                            ' Any error other than a missing file propagates out of this function.
                            ' Archive, as above, marks that the file exists.
                            Attr = GetAttr(camera.GetVideoPath()) Or FileAttribute.Archive ' Get the file's attributes.
                        Catch ex As System.IO.FileNotFoundException
                            Attr = 0  ' no such file
                        End Try
                        If Attr = 0 Then
                            ret = True
                        Else
                            Dim Announce As String
                            Dim Icon As Microsoft.VisualBasic.MsgBoxStyle = Microsoft.VisualBasic.MsgBoxStyle.OkCancel
                            Dim DefBut As Microsoft.VisualBasic.MsgBoxStyle = Microsoft.VisualBasic.MsgBoxStyle.DefaultButton2
                            Dim VBut As Microsoft.VisualBasic.MsgBoxStyle = Microsoft.VisualBasic.MsgBoxStyle.Exclamation

                            If (Attr And Microsoft.VisualBasic.FileAttribute.ReadOnly) <> 0 Then
                                Announce = camera.GetVideoPath() & " is read-only.  Please choose a different file."
                            ElseIf (Attr And Microsoft.VisualBasic.FileAttribute.System) <> 0 Then
                                Announce = camera.GetVideoPath() & " is a system file.  Please choose a different file."
                            ElseIf (Attr And Microsoft.VisualBasic.FileAttribute.Directory) <> 0 Then
                                Announce = camera.GetVideoPath() & " is a directory.  Please choose a different file."
                            Else
                                Announce = camera.GetVideoPath() & " file already exists.  Do you want to overwrite it?"
                                Icon = Microsoft.VisualBasic.MsgBoxStyle.YesNoCancel
                                DefBut = Microsoft.VisualBasic.MsgBoxStyle.DefaultButton3
                                VBut = Microsoft.VisualBasic.MsgBoxStyle.Question
                            End If

                            ' Yes confirms this camera and moves on to the next. OK or No stops
                            ' the check and shows the dialog again, so ret ends True only when
                            ' every selected camera is either free or confirmed.
                            Select Case Microsoft.VisualBasic.MsgBox(Announce, Icon Or DefBut Or VBut, "Save As")
                                Case Microsoft.VisualBasic.MsgBoxResult.Yes
                                    ret = True
                                Case Microsoft.VisualBasic.MsgBoxResult.Cancel
                                    ret = False
                                    Exit Do
                                Case Microsoft.VisualBasic.MsgBoxResult.Ok
                                    ret = False
                                    Exit For
                                Case Microsoft.VisualBasic.MsgBoxResult.No
                                    ret = False
                                    Exit For
                            End Select
                        End If
                    End If
                Next
                If ret Then Exit Do
                ' With no camera ticked, ret is still False. The user can pick again or cancel.
                If cSelected = 0 Then
                    If (MsgBoxResult.Cancel = MsgBox("No cameras were selected. Please select one or more cameras to save.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Save As")) Then Exit Do
                End If
            End If
        Loop

        Return ret
    End Function

    Private Sub main_form_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Marks the form as closing, then resets and saves the options, in that order.
        is_closing = True
        Me.Reset(False)
        Me.options_save()
    End Sub

    Public Sub clip_available(ByVal clip_data As System.Windows.Forms.IDataObject)
        ' Copy menus are enabled only while there is data to put on the clipboard.
        Me.clip_data = clip_data

        ' set appropriate copy commands
        menu_copy.Enabled = Me.clip_data IsNot Nothing
        menu_edit_copy_popup.Enabled = Me.clip_data IsNot Nothing
    End Sub

    Private Sub menu_copy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_copy.Click
        System.Windows.Forms.Clipboard.SetDataObject(clip_data)
    End Sub

    Private Sub menu_edit_copy_popup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_edit_copy_popup.Click
        menu_copy_Click(sender, e)
    End Sub

    Private Sub menu_edit_popup_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_edit_popup.Popup
    End Sub

    Private Sub menu_explore_gsx_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Opens the gsx folder in the shell's file browser.
        ShellExecute(0, "explore", gsx_dir, Nothing, Nothing, SW_SHOWDEFAULT)
    End Sub

    ' True while a drag that started in the clip list runs, so that it is not dropped back on it.
    Private m_bDraggingClips As Boolean

    Private Sub lstFiles_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstFiles.MouseMove

        ' we want to capture initiate of left-click-drag drag-drop but not disturb left-click select
        If e.Button <> Windows.Forms.MouseButtons.Left Then
            Exit Sub   ' Not initiating a drag-drop
        End If

        ' calculate linked files
        Me.list_clips_available(lstFiles)

        If (clip_data Is Nothing) Then
            ' no files to drag-drop
            Return
        End If

        ' OK, initiate drag and drop
        m_bDraggingClips = True
        ' DoDragDrop returns only when the drag ends, so the flag covers exactly the time the drag
        ' is active.
        lstFiles.DoDragDrop(clip_data, Windows.Forms.DragDropEffects.Copy)
        m_bDraggingClips = False
    End Sub

    Private Sub menu_sel_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_sel.Popup
        ' only allow clip save with valid selection
        menu_clip_save.Enabled = (sel_t1 <> sel_t0)
        menu_clip_email.Enabled = menu_clip_save.Enabled
        menu_file_email_clip.Enabled = menu_clip_save.Enabled
        menu_file_save_clip.Enabled = menu_clip_save.Enabled

        ' only allow still save with valid  camera
        menu_still.Enabled = (clip_current() IsNot Nothing)
        menu_still_email.Enabled = menu_still.Enabled
        menu_file_email_still.Enabled = menu_still.Enabled
        menu_file_save_still.Enabled = menu_still.Enabled
    End Sub

End Class
