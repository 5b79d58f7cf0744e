' Partial form class that tailors the configuration form to the current product and keeps its
' dependent drop-down lists consistent. product_label asks m_viewer whether each tab's and
' control's Tag fits the product: tabs that do not fit are removed and controls that do not fit
' are hidden. It then subscribes every control on the tabs to onchanged_dirty, so any edit marks
' the file as changed. The fill methods rebuild combo boxes from LabelValue pairs and try to
' restore the earlier choice. Selection changes cascade: the TV norm refills resolution and then
' frame rate, and resolution or camera max refill frame rate; scroll handlers copy track bar
' values into their labels.
Partial Public Class gsxconfig
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    Public Sub product_label()
        ' Without the "sensor-bus" flag the bus label is shortened to "ID"; with the flag it keeps
        ' its designer text.
        If Not m_viewer.product_flag("sensor-bus") Then
            Me.lbl_busid.Text = "ID"
        End If

        For Each tp As TabPage In Me.TabControl1.TabPages
            ' Tag is an Object and is converted to a String here; a control without a Tag gives
            ' Nothing, which VB string comparison treats as "", so untagged pages and controls are
            ' always kept.
            Dim tag As String = tp.Tag
            If tag <> "" And Not m_viewer.product_matches(tag) Then
                Me.TabControl1.TabPages.Remove(tp)
            Else
                ' Controls that pass the tag test are searched one level deeper, but only when
                ' they are GroupBoxes; controls nested more deeply get no handlers.
                For Each ctl As Control In tp.Controls
                    tag = ctl.Tag
                    If tag <> "" And Not m_viewer.product_matches(tag) Then
                        ctl.Visible = False
                    Else
                        If TypeOf ctl Is GroupBox Then
                            For Each inner As Control In ctl.Controls
                                tag = inner.Tag
                                If tag <> "" And Not m_viewer.product_matches(tag) Then
                                    inner.Visible = False
                                End If
                                ' Children are wired whether or not they were just hidden, so a
                                ' hidden control that is changed in code still marks the file
                                ' dirty.
                                AddHandler inner.TextChanged, AddressOf onchanged_dirty
                                If TypeOf inner Is ComboBox Then
                                    Dim p As ComboBox = inner
                                    AddHandler p.SelectedIndexChanged, AddressOf onchanged_dirty
                                ElseIf TypeOf inner Is CheckBox Then
                                    Dim p As CheckBox = inner
                                    AddHandler p.CheckedChanged, AddressOf onchanged_dirty
                                ElseIf TypeOf inner Is RadioButton Then
                                    Dim p As RadioButton = inner
                                    AddHandler p.CheckedChanged, AddressOf onchanged_dirty
                                ElseIf TypeOf inner Is TrackBar Then
                                    Dim p As TrackBar = inner
                                    AddHandler p.ValueChanged, AddressOf onchanged_dirty
                                End If
                            Next
                        End If
                    End If
                    ' The direct child is wired even when it was hidden. A GroupBox gets only its
                    ' TextChanged handler, because it matches none of the typed branches below.
                    AddHandler ctl.TextChanged, AddressOf onchanged_dirty
                    If TypeOf ctl Is ComboBox Then
                        Dim p As ComboBox = ctl
                        AddHandler p.SelectedIndexChanged, AddressOf onchanged_dirty
                    ElseIf TypeOf ctl Is CheckBox Then
                        Dim p As CheckBox = ctl
                        AddHandler p.CheckedChanged, AddressOf onchanged_dirty
                    ElseIf TypeOf ctl Is RadioButton Then
                        Dim p As RadioButton = ctl
                        AddHandler p.CheckedChanged, AddressOf onchanged_dirty
                    ElseIf TypeOf ctl Is TrackBar Then
                        Dim p As TrackBar = ctl
                        AddHandler p.ValueChanged, AddressOf onchanged_dirty
                    End If
                Next
            End If
        Next
        ' TabCount is an Integer used as a Boolean, so it is True only when at least one tab
        ' survived the removals; selecting index 0 on an empty TabControl is avoided.
        If Me.TabControl1.TabCount Then
            Me.TabControl1.SelectedIndex = 0
        End If

    End Sub

#Region "Combo and Trackbar Filling"

    ''' <summary>
    ''' Forwards the grid's own Changed event to the shared dirty handler, so edits in the motion
    ''' grid count like edits in ordinary controls.
    ''' </summary>
    Private Sub MotionGrid1_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles MotionGrid1.Changed
        onchanged_dirty(sender, e)
    End Sub

    Private Sub ctl_record_fps_fill()
        Dim selected As Integer = -1
        Try
            ' The old position is kept as an index, not a value. Index 2 means "10" in the
            ' Hauppauge list but "8" in a Volcano PAL list, so a norm switch can change the rate
            ' while keeping the position.
            selected = Me.ctl_record_fps.SelectedIndex
        Catch ex As Exception
        End Try

        Me.ctl_record_fps.Items.Clear()
        Dim pal As Boolean = False
        Dim ln As LabelValue
        Try
            ' A TV norm entry whose value is 0 selects the PAL lists. An empty norm box gives a
            ' Nothing item, the access throws, and the NTSC lists are used.
            ln = Me.ctl_tv_norm.SelectedItem
            pal = ln.Value.Equals(0)
        Catch ex As Exception
            pal = False
        End Try

        ' Only the first matching video flag is used, in this order. With none of the three flags
        ' the list stays empty and the method leaves at the empty check below.
        If Me.m_viewer.product_flag("video-hauppauge") Then
            ctl_record_fps_fill_hauppauge(pal)
        ElseIf Me.m_viewer.product_flag("video-volcano") Then
            ctl_record_fps_fill_volcano(pal)
        ElseIf Me.m_viewer.product_flag("video-hikvision") Then
            ctl_record_fps_fill_hikvision(pal)
        End If

        ' With no previous selection, pick the entry whose value is "0". Every list ends with that
        ' entry, so the highest rate is chosen. An empty list has nothing to select.
        If Me.ctl_record_fps.Items.Count = 0 Then Exit Sub
        If selected < 0 Then ' no selection
            Dim bestIndex As Integer = 0
            For i As Integer = 0 To Me.ctl_record_fps.Items.Count - 1
                Dim lbl As LabelValue = Me.ctl_record_fps.Items(i)
                ' Frame rate values are stored as strings, so the test is against "0" rather than
                ' the integer 0 that the other lists use.
                If lbl.Value.Equals("0") Then bestIndex = i
            Next
            Me.ctl_record_fps.SelectedIndex = bestIndex
        ElseIf selected > Me.ctl_record_fps.Items.Count - 1 Then
            Me.ctl_record_fps.SelectedIndex = Me.ctl_record_fps.Items.Count - 1
        Else
            Me.ctl_record_fps.SelectedIndex = selected
        End If
    End Sub

    ''' <summary>
    ''' Fixed lists: NTSC steps up to 30 and PAL up to 25. The top rate carries value "0", the entry
    ''' chosen by default.
    ''' </summary>
    Private Sub ctl_record_fps_fill_hauppauge(ByVal pal As Boolean)
        If Not pal Then
            Me.ctl_record_fps.Items.Add(New LabelValue("1", "1"))
            Me.ctl_record_fps.Items.Add(New LabelValue("5", "5"))
            Me.ctl_record_fps.Items.Add(New LabelValue("10", "10"))
            Me.ctl_record_fps.Items.Add(New LabelValue("15", "15"))
            Me.ctl_record_fps.Items.Add(New LabelValue("20", "20"))
            Me.ctl_record_fps.Items.Add(New LabelValue("25", "25"))
            Me.ctl_record_fps.Items.Add(New LabelValue("30", "0"))
        Else
            Me.ctl_record_fps.Items.Add(New LabelValue("1", "1"))
            Me.ctl_record_fps.Items.Add(New LabelValue("5", "5"))
            Me.ctl_record_fps.Items.Add(New LabelValue("10", "10"))
            Me.ctl_record_fps.Items.Add(New LabelValue("15", "15"))
            Me.ctl_record_fps.Items.Add(New LabelValue("20", "20"))
            Me.ctl_record_fps.Items.Add(New LabelValue("25", "0"))
        End If
    End Sub

    Private Sub ctl_record_fps_fill_volcano(ByVal pal As Boolean)
        Dim raw As Boolean = False
        Dim maxIdx As Integer
        Try
            ' SelectedIndex is -1 when the camera max box has nothing selected. No Case below
            ' matches -1, so the list stays empty.
            maxIdx = Me.ctl_camera_max.SelectedIndex
        Catch ex As Exception
            maxIdx = 3
        End Try
        Try
            Dim lbl As LabelValue = Me.ctl_resolution.SelectedItem
            ' Resolution value 1 is the 4CIF entry that ctl_resolution_fill adds. Any other value,
            ' or no selection, keeps the full rate lists.
            raw = lbl.Value.Equals(1)
        Catch ex As Exception
            raw = False
        End Try

        If Not pal Then
            If Not raw Then
                ' Without the 4CIF resolution, indices 0 to 3 all get the full seven NTSC rates.
                ' Indices 4 to 7 add nothing and leave the list empty.
                Select Case maxIdx
                    Case 0, 1, 2, 3
                        Me.ctl_record_fps.Items.Add(New LabelValue("1", "1"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("5", "5"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("10", "10"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("15", "15"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("20", "20"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("25", "25"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("30", "0"))
                    Case 4
                    Case 5
                    Case 6
                    Case 7
                End Select
            Else
                ' With the 4CIF resolution, each higher camera index removes the top rate. At
                ' index 2 the list is 1, 5, 10, 15, 20, and the 20 entry carries "0".
                Select Case maxIdx
                    Case 0
                        Me.ctl_record_fps.Items.Add(New LabelValue("1", "1"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("5", "5"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("10", "10"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("15", "15"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("20", "20"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("25", "25"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("30", "0"))
                    Case 1
                        Me.ctl_record_fps.Items.Add(New LabelValue("1", "1"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("5", "5"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("10", "10"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("15", "15"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("20", "20"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("25", "0"))
                    Case 2
                        Me.ctl_record_fps.Items.Add(New LabelValue("1", "1"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("5", "5"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("10", "10"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("15", "15"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("20", "0"))
                    Case 3
                        Me.ctl_record_fps.Items.Add(New LabelValue("1", "1"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("5", "5"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("10", "10"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("15", "0"))
                    Case 4
                    Case 5
                    Case 6
                    Case 7
                End Select
            End If
        Else
            If Not raw Then
                Select Case maxIdx
                    ' The PAL steps are 1, 4, 8, 12, 16, 20 and 25, with 25 as the "0" entry.
                    ' Indices 0 to 3 share this list when the resolution is not 4CIF.
                    Case 0, 1, 2, 3
                        Me.ctl_record_fps.Items.Add(New LabelValue("1", "1"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("4", "4"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("8", "8"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("12", "12"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("16", "16"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("20", "20"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("25", "0"))
                    Case 4
                    Case 5
                    Case 6
                    Case 7
                End Select
            Else
                ' The PAL 4CIF top rate falls 25, 20, 16, 12 across camera indices 0 to 3.
                ' Example: index 3 gives 1, 4, 8, 12, with 12 as "0".
                Select Case maxIdx
                    Case 0
                        Me.ctl_record_fps.Items.Add(New LabelValue("1", "1"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("4", "4"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("8", "8"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("12", "12"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("16", "16"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("20", "20"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("25", "0"))
                    Case 1
                        Me.ctl_record_fps.Items.Add(New LabelValue("1", "1"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("4", "4"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("8", "8"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("12", "12"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("16", "16"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("20", "0"))
                    Case 2
                        Me.ctl_record_fps.Items.Add(New LabelValue("1", "1"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("4", "4"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("8", "8"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("12", "12"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("16", "0"))
                    Case 3
                        Me.ctl_record_fps.Items.Add(New LabelValue("1", "1"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("4", "4"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("8", "8"))
                        Me.ctl_record_fps.Items.Add(New LabelValue("12", "0"))
                    Case 4
                    Case 5
                    Case 6
                    Case 7
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' The lists match the Hauppauge ones rate for rate, including the top entry carrying "0".
    ''' </summary>
    Private Sub ctl_record_fps_fill_hikvision(ByVal pal As Boolean)
        If Not pal Then
            Me.ctl_record_fps.Items.Add(New LabelValue("1", "1"))
            Me.ctl_record_fps.Items.Add(New LabelValue("5", "5"))
            Me.ctl_record_fps.Items.Add(New LabelValue("10", "10"))
            Me.ctl_record_fps.Items.Add(New LabelValue("15", "15"))
            Me.ctl_record_fps.Items.Add(New LabelValue("20", "20"))
            Me.ctl_record_fps.Items.Add(New LabelValue("25", "25"))
            Me.ctl_record_fps.Items.Add(New LabelValue("30", "0"))
        Else
            Me.ctl_record_fps.Items.Add(New LabelValue("1", "1"))
            Me.ctl_record_fps.Items.Add(New LabelValue("5", "5"))
            Me.ctl_record_fps.Items.Add(New LabelValue("10", "10"))
            Me.ctl_record_fps.Items.Add(New LabelValue("15", "15"))
            Me.ctl_record_fps.Items.Add(New LabelValue("20", "20"))
            Me.ctl_record_fps.Items.Add(New LabelValue("25", "0"))
        End If
    End Sub

    Private Sub ctl_resolution_fill()
        Dim selected As Integer = 0
        Try
            Dim ln As LabelValue = Me.ctl_resolution.SelectedItem
            ' The old choice is kept as its value, not its index. With no selection the Nothing
            ' item throws here, and selected stays 0.
            selected = ln.Value
        Catch ex As Exception
        End Try
        Me.ctl_resolution.Items.Clear()
        Dim pal As Boolean = False
        Try
            Dim ln As LabelValue = Me.ctl_tv_norm.SelectedItem
            pal = ln.Value.Equals(0)
        Catch ex As Exception
        End Try

        ' This test uses product_matches, while ctl_record_fps_fill picks the Hikvision list with
        ' product_flag.
        If Me.m_viewer.product_matches("video-hikvision") Then ' 0 = 2CIF, 1 = 4CIF
            ' CIF gets value 2 so that 0 and 1 keep the same meaning (2CIF, 4CIF) in both lists.
            Me.ctl_resolution.Items.Add(New LabelValue("CIF", 2))
            Me.ctl_resolution.Items.Add(New LabelValue("2CIF", 0))
            Me.ctl_resolution.Items.Add(New LabelValue("4CIF", 1))
        Else
            Me.ctl_resolution.Items.Add(New LabelValue("2CIF", 0))
            Me.ctl_resolution.Items.Add(New LabelValue("4CIF", 1))
        End If
        Dim bestIndex As Integer = -1
        Dim defaultIndex As Integer = 0
        ' The first entry whose value equals the old one wins. Otherwise the entry with value 0 is
        ' used. Example: CIF (2) picked on Hikvision, then a list without 2, gives 2CIF at index
        ' 0.
        For i As Integer = 0 To Me.ctl_resolution.Items.Count - 1
            Dim lbl As LabelValue = Me.ctl_resolution.Items(i)
            If lbl.Value.Equals(selected) Then
                bestIndex = i
                Exit For ' perfect match, no need to look away
            ElseIf lbl.Value.Equals(0) Then
                defaultIndex = i ' no closer match than zero
            End If
        Next
        If bestIndex < 0 Then bestIndex = defaultIndex
        ' Setting SelectedIndex to a new index raises SelectedIndexChanged, whose handler refills
        ' the frame rate list from this resolution.
        Me.ctl_resolution.SelectedIndex = bestIndex
    End Sub

    Private Sub ctl_backlight_fill()
        Dim selected As Integer = 0
        With Me.ctl_backlight
            Try
                Dim ln As LabelValue = .SelectedItem
                ' A backlight value kept from before is looked up again after the rebuild. With
                ' nothing selected it stays 0, which is the Off entry.
                selected = ln.Value
            Catch ex As Exception
            End Try
            .Items.Clear()
            .Items.Add(New LabelValue("Off", 0))
            .Items.Add(New LabelValue("1", 1))
            .Items.Add(New LabelValue("2", 2))
            .Items.Add(New LabelValue("5", 5))
            .Items.Add(New LabelValue("10", 10))
            .Items.Add(New LabelValue("15", 15))
            .Items.Add(New LabelValue("30", 30))
            ' 255 stands for always on, next to the timed steps 1 to 30.
            .Items.Add(New LabelValue("On", 255))

            Dim bestIndex As Integer = -1
            Dim defaultIndex As Integer = 0
            For i As Integer = 0 To .Items.Count - 1
                Dim lbl As LabelValue = .Items(i)
                ' An old value that is not in the list, such as 7, finds no match and falls back
                ' to Off, the zero-valued entry at index 0.
                If lbl.Value.Equals(selected) Then
                    bestIndex = i
                    Exit For ' perfect match, no need to look away
                ElseIf lbl.Value.Equals(0) Then
                    defaultIndex = i ' no closer match than zero
                End If
            Next
            If bestIndex < 0 Then bestIndex = defaultIndex
            .SelectedIndex = bestIndex
        End With
    End Sub

    Private Sub ctl_video_out_fill()
        Dim selected As Integer = 0
        With Me.ctl_video_out
            Try
                Dim ln As LabelValue = .SelectedItem
                ' With no previous selection the value is 0, so Composite is restored.
                selected = ln.Value
            Catch ex As Exception
            End Try
            .Items.Clear()
            .Items.Add(New LabelValue("Composite", 0))
            .Items.Add(New LabelValue("SVGA", 1))

            Dim bestIndex As Integer = -1
            Dim defaultIndex As Integer = 0
            For i As Integer = 0 To .Items.Count - 1
                Dim lbl As LabelValue = .Items(i)
                ' Only values 0 and 1 can match. Any other old value falls back to the zero-valued
                ' Composite entry.
                If lbl.Value.Equals(selected) Then
                    bestIndex = i
                    Exit For ' perfect match, no need to look away
                ElseIf lbl.Value.Equals(0) Then
                    defaultIndex = i ' no closer match than zero
                End If
            Next
            If bestIndex < 0 Then bestIndex = defaultIndex
            .SelectedIndex = bestIndex
        End With
    End Sub

    Private Sub ctl_countdown_trigger_fill()
        Dim selected As Integer = 0
        With Me.ctl_countdown_trigger
            Try
                Dim ln As LabelValue = .SelectedItem
                ' The trigger is restored by its bit value, so renaming a sensor keeps the same
                ' trigger selected.
                selected = ln.Value
            Catch ex As Exception
            End Try
            .Items.Clear()
            ' Each sensor's entry is labelled with the current text of its name box and carries
            ' one bit: sensor n gets 2^n.
            Me.ctl_countdown_trigger.Items.Add(New LabelValue(Me.ctl_sensor_name(0).Text, 1))
            Me.ctl_countdown_trigger.Items.Add(New LabelValue(Me.ctl_sensor_name(1).Text, 2))
            Me.ctl_countdown_trigger.Items.Add(New LabelValue(Me.ctl_sensor_name(2).Text, 4))
            If Me.m_viewer.product_matches("product-viperfish_deep") Then
                ' "Any" is the OR of the listed bits: 7 = 1|2|4 for the three-sensor list. The
                ' eight-sensor list below uses 255 = 1|2|…|128.
                .Items.Add(New LabelValue("Any", 7))
            Else
                Me.ctl_countdown_trigger.Items.Add(New LabelValue(Me.ctl_sensor_name(3).Text, 8))
                Me.ctl_countdown_trigger.Items.Add(New LabelValue(Me.ctl_sensor_name(4).Text, 16))
                Me.ctl_countdown_trigger.Items.Add(New LabelValue(Me.ctl_sensor_name(5).Text, 32))
                Me.ctl_countdown_trigger.Items.Add(New LabelValue(Me.ctl_sensor_name(6).Text, 64))
                Me.ctl_countdown_trigger.Items.Add(New LabelValue(Me.ctl_sensor_name(7).Text, 128))
                .Items.Add(New LabelValue("Any", 255))
            End If

            Dim bestIndex As Integer = -1
            ' No trigger entry has value 0, so defaultIndex never moves and an unmatched old value
            ' selects the first sensor.
            Dim defaultIndex As Integer = 0
            For i As Integer = 0 To .Items.Count - 1
                Dim lbl As LabelValue = .Items(i)
                If lbl.Value.Equals(selected) Then
                    bestIndex = i
                    Exit For ' perfect match, no need to look away
                ElseIf lbl.Value.Equals(0) Then
                    defaultIndex = i ' no closer match than zero
                End If
            Next
            If bestIndex < 0 Then bestIndex = defaultIndex
            .SelectedIndex = bestIndex
        End With
    End Sub

    Private Sub ctl_audio_fill()
        ' Unlike the other fill methods, this one keeps no earlier selection and sets none. The
        ' caller must select an entry after filling.
        Me.ctl_audio.Items.Clear()
        If Me.m_viewer.product_matches("video-hikvision") Then
            ' Hikvision offers only the camera microphone (0), plus the None entry that every
            ' product gets at the end.
            Me.ctl_audio.Items.Add(New LabelValue("Camera Mic", 0))
        Else
            Dim use_mp3 As Boolean = False
            ' MP3 entries are offered when either the "audio-mp3" flag or the
            ' "product-viperfish_land" flag is set.
            If Me.m_viewer.product_flag("audio-mp3") Or Me.m_viewer.product_flag("product-viperfish_land") Then
                use_mp3 = True
            End If
            Dim use_line As Boolean = True
            ' These two products get the "Line" wording for mono entries. Their values stay 0 for
            ' MP3 and 2 for PCM, the same as with the "Mic" wording.
            If Me.m_viewer.product_matches("product-gsx_nitro") Or Me.m_viewer.product_matches("product-viperfish_titan") Then
                use_line = False
            End If

            If use_line Then
                If use_mp3 Then
                    Me.ctl_audio.Items.Add(New LabelValue("Mono MP3 Mic", 0))
                End If
                Me.ctl_audio.Items.Add(New LabelValue("Mono PCM Mic", 2))
            Else
                If use_mp3 Then
                    Me.ctl_audio.Items.Add(New LabelValue("Mono MP3 Line", 0))
                End If
                Me.ctl_audio.Items.Add(New LabelValue("Mono PCM Line", 2))
            End If
            ' Stereo entries use values 3 (MP3) and 4 (PCM). Value 0 is shared by the Hikvision
            ' camera mic and the MP3 mono entry.
            If Not Me.m_viewer.product_matches("product-viperfish_deep") Then ' no stereo for deep sea
                If use_mp3 Then
                    Me.ctl_audio.Items.Add(New LabelValue("Stereo MP3 Line", 3))
                End If
                Me.ctl_audio.Items.Add(New LabelValue("Stereo PCM Line", 4))
            End If
        End If

        ' "None" (value 1) is always added last, whatever the product.
        Me.ctl_audio.Items.Add(New LabelValue("None", 1))
    End Sub

    Private Sub ctl_tv_norm_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctl_tv_norm.SelectedIndexChanged
        ' Resolution is refilled first because ctl_record_fps_fill_volcano reads the selected
        ' resolution. Filling in the other order would build frame rates from the old resolution.
        Me.ctl_resolution_fill()
        Me.ctl_record_fps_fill()
    End Sub

    Private Sub ctl_camera_max_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctl_camera_max.SelectedIndexChanged
        ' The Volcano frame rate list depends on the camera max index, so the list is rebuilt for
        ' the new index.
        Me.ctl_record_fps_fill()
    End Sub

    Private Sub ctl_resolution_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctl_resolution.SelectedIndexChanged
        ' A change to or from 4CIF changes the Volcano rate ceiling, so the frame rate list is
        ' refilled.
        Me.ctl_record_fps_fill()
    End Sub

    Private Sub ctl_brightness_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctl_brightness.Scroll
        ' The Integer value is converted to text implicitly.
        Me.label_brightness.Text = Me.ctl_brightness.Value
    End Sub

    Private Sub ctl_hue_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctl_hue.Scroll
        Me.label_hue.Text = Me.ctl_hue.Value
    End Sub

    Private Sub ctl_saturation_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctl_saturation.Scroll
        Me.label_saturation.Text = Me.ctl_saturation.Value
    End Sub

    Private Sub ctl_contrast_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctl_contrast.Scroll
        Me.label_contrast.Text = Me.ctl_contrast.Value
    End Sub

    Private Sub ctl_sensor_name_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' A sensor name change marks the file dirty and rebuilds the trigger list, so the labels
        ' show the new name while the chosen bit stays selected.
        Me.file_dirty(True)
        Me.ctl_countdown_trigger_fill()
    End Sub

    Private Sub ctl_intVmin_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctl_intVmin.Scroll
        Me.file_dirty(True)
        ' The track bar holds tenths: a value of 125 shows as "12.5".
        Me.label_intVmin.Text = Me.ctl_intVmin.Value / 10.0
    End Sub
    Private Sub ctl_intVmax_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.file_dirty(True)
        ' Same tenths scaling as the minimum: 140 shows as "14".
        Me.label_intVmax.Text = Me.ctl_intVmax.Value / 10.0
    End Sub
    Private Sub ctl_extVmin_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctl_extVmin.Scroll
        ' Shown in tenths like the internal limits. This handler does not mark the file dirty.
        Me.label_extVmin.Text = Me.ctl_extVmin.Value / 10.0
    End Sub
    Private Sub ctl_extVmax_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Value divided by ten, for example 95 shows as "9.5".
        Me.label_extVmax.Text = Me.ctl_extVmax.Value / 10.0
    End Sub

    Private Sub ctl_lineIn_Scroll(ByVal sender As Object, ByVal e As EventArgs) Handles ctl_lineIn.Scroll
        ' The line-in level is shown as the raw track bar value, with no scaling.
        label_lineIn.Text = Me.ctl_lineIn.Value
    End Sub

    Private Sub ctl_lineOut_Scroll(ByVal sender As Object, ByVal e As EventArgs) Handles ctl_lineOut.Scroll
        ' The line-out level is shown unscaled, like the line-in level.
        label_lineOut.Text = Me.ctl_lineOut.Value
    End Sub
#End Region

End Class
