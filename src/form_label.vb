''' <summary>
''' Shows a clip's details and a selection summary in labels; all methods other than show_clip and
''' show_sel are empty. show_clip copies the clip's busid into lblBusID and passes t through the
''' clip's timezone_offset twice, formatting one result with readable_date and the other with
''' readable_time. show_sel shows lblSel only when sel_dt is positive, yet always rewrites its text
''' from readable_duration(sel_dt) and readable_bytes(sel_ds), so a zero duration leaves the new
''' text hidden.
''' </summary>
Public Class form_label
    Inherits System.Windows.Forms.Form

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub form_label_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub show_clip(ByVal c As VideoClip, ByVal t As Double)
        lblBusID.Text = c.busid
        lblDate.Text = readable_date(c.timezone_offset(t))
        lblTime.Text = readable_time(c.timezone_offset(t))
    End Sub

    Public Sub show_sel(ByVal sel_dt As Double, ByVal sel_ds As Double)
        lblSel.Visible = (sel_dt > 0)
        lblSel.Text = "Selected " + readable_duration(sel_dt) + " " + readable_bytes(sel_ds)
    End Sub

    Private Sub lblBusID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

    End Sub

    Private Sub lblDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDate.Click

    End Sub

    Private Sub Panel2_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel2.Paint

    End Sub

    Private Sub lblSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSel.Click

    End Sub

    Private Sub form_label_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

    End Sub
End Class
