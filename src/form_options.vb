''' <summary>
''' Edits main_form's sensor settings and, when its codec-601 product flag is set, a frame size
''' listed in dbuzz601.ini. The constructor builds one check box per sensor_template entry, and Load
''' sets the ignore box and either builds frame size radio buttons or removes the video tab. Each
''' generated control and the ignore box report edits through onchanged_dirty, which enables Apply.
''' Apply writes back values to main_form and clears the dirty state; OK applies then closes, and
''' Cancel only closes.
''' </summary>
Public Class form_options
    Inherits System.Windows.Forms.Form

    Private main_form As main_form
    ''' <summary>
    ''' Parallel to sensor_template: element i edits entry i, so both arrays keep the same length
    ''' and order.
    ''' </summary>
    Private ctl_sensor_check() As CheckBox
    ''' <summary>
    ''' Stays Nothing unless Load found at least one frame size; Apply checks this before reading
    ''' it.
    ''' </summary>
    Private ctl_modriff_size() As RadioButton
    Private dirty As Boolean

    Public Sub New(ByVal main_form As main_form)
        Me.main_form = main_form
        InitializeComponent()

        ' One check box per sensor of sensor_template, built from the hidden prototype and stacked
        ' below it.
        Dim i As Integer
        ' Each box sits one prototype height below the previous one; with a height of 24, box 2
        ' lands 48 pixels below the prototype.
        Dim offset As Integer = ctl_sensor_check_proto.Size.Height
        ReDim ctl_sensor_check(main_form.sensor_template.Length - 1)
        For i = 0 To UBound(ctl_sensor_check)
            ctl_sensor_check(i) = New CheckBox
            ctl_sensor_check(i).Size = ctl_sensor_check_proto.Size
            ctl_sensor_check(i).Location = New Point(ctl_sensor_check_proto.Location.X, ctl_sensor_check_proto.Location.Y + offset * i)
            ctl_sensor_check(i).ImageAlign = ctl_sensor_check_proto.ImageAlign
            ctl_sensor_check(i).Image = main_form.imgSensor.Images(main_form.sensor_template(i).icon)
            ctl_sensor_check(i).Text = main_form.sensor_template(i).label
            ctl_sensor_check(i).Checked = main_form.sensor_template(i).display_bar <> 0
            ctl_sensor_check(i).Parent = ctl_sensor_check_proto.Parent
            ' Attached after Checked is set, so filling in the initial state does not mark the
            ' form dirty.
            AddHandler ctl_sensor_check(i).CheckedChanged, AddressOf onchanged_dirty
        Next
        ctl_sensor_check_proto.Hide()
        AddHandler ctl_sensor_ignore.CheckedChanged, AddressOf onchanged_dirty
    End Sub

    Private Sub cmd_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_ok.Click
        Me.cmd_apply_Click(sender, e)
        Me.Close()
    End Sub

    Private Sub cmd_apply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_apply.Click
        ' apply changes
        Dim c As Boolean, i As Integer
        c = False
        For i = 0 To ctl_sensor_check.Length - 1
            ' display_bar holds a CheckState value, Unchecked 0 or Checked 1; an entry stored as 2
            ' shows checked, differs from Checked here and is rewritten as 1.
            If main_form.sensor_template(i).display_bar <> ctl_sensor_check(i).CheckState Then
                main_form.sensor_template(i).display_bar = ctl_sensor_check(i).CheckState
                c = True
            End If
        Next
        If main_form.sensor_ignore <> ctl_sensor_ignore.Checked Then
            main_form.sensor_ignore = ctl_sensor_ignore.Checked
            c = True
        End If
        ' main_form is refreshed only when a sensor value changed; a frame size change alone skips
        ' options_changed and update_graph.
        If c Then
            main_form.options_changed()
            main_form.update_graph()
        End If

        ' If no button is checked, for example when the current size is not in the list,
        ' modriff_size keeps its value.
        If Not (ctl_modriff_size Is Nothing) And main_form.product_flag("codec-601") Then

            For i = 0 To ctl_modriff_size.Length - 1
                If ctl_modriff_size(i).Checked Then
                    main_form.modriff_size = CInt(ctl_modriff_size(i).Tag)
                End If
            Next
        End If

        Me.file_dirty(False)
    End Sub

    Private Sub cmd_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_cancel.Click
        ' Unapplied edits are dropped, because only Apply copies control values into main_form.
        Me.Close()
    End Sub

    Private Sub onchanged_dirty(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.file_dirty(True)
    End Sub

    Public Sub file_dirty(ByVal dirty As Boolean)
        Me.dirty = dirty
        Me.cmd_ok.Enabled = True
        Me.cmd_cancel.Enabled = True
        Me.cmd_apply.Enabled = dirty
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged

    End Sub

    Private Sub tab_options_video_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tab_options_video.Click

    End Sub

    Private Sub ctl_sensor_check_proto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctl_sensor_check_proto.CheckedChanged

    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub form_options_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim fname As String, s As String
        ' When the value changes this fires onchanged_dirty, attached in the constructor; the
        ' file_dirty(False) at the end of Load resets that.
        ctl_sensor_ignore.Checked = main_form.sensor_ignore

        fname = IO.Path.Combine(GetSysDir(), "dbuzz601.ini")
        s = GetIni("DECODE", "Frames", "", fname)

        ' The frame sizes are a comma-separated list; one radio button each, from the prototype.
        If main_form.product_flag("codec-601") Then
            Dim sizes() As String = s.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            ' An empty list leaves ctl_modriff_size as Nothing and the loop runs zero times.
            If sizes.Length > 0 Then ReDim ctl_modriff_size(sizes.Length - 1)
            For i As Integer = 0 To sizes.Length - 1
                Dim size As String = sizes(i).Trim()
                ctl_modriff_size(i) = New RadioButton
                ctl_modriff_size(i).Size = ctl_modriff_size_proto.Size
                ctl_modriff_size(i).Location = New Point(ctl_modriff_size_proto.Location.X, ctl_modriff_size_proto.Location.Y + ctl_modriff_size_proto.Size.Height * i)
                ctl_modriff_size(i).Text = size
                ctl_modriff_size(i).Tag = size
                ' The button matching main_form.modriff_size starts checked; CInt throws on any
                ' entry that is not numeric.
                ctl_modriff_size(i).Checked = (CInt(size) = main_form.modriff_size)
                ctl_modriff_size(i).Parent = ctl_modriff_size_proto.Parent
                AddHandler ctl_modriff_size(i).CheckedChanged, AddressOf onchanged_dirty
            Next
        Else
            ' Without the codec-601 flag the frame size page is removed and ctl_modriff_size stays
            ' Nothing.
            TabControl1.TabPages.Remove(tab_options_video)
        End If

        file_dirty(False)

    End Sub

    Private Sub ctl_sensor_ignore_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctl_sensor_ignore.CheckedChanged

    End Sub

    Private Sub ctl_modriff_size_proto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctl_modriff_size_proto.CheckedChanged

    End Sub

    Private Sub tab_options_sensors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tab_options_sensors.Click

    End Sub
End Class
