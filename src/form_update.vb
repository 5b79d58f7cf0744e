' Shows a dialog titled with main_form's product name and a fixed message saying no updates are
' available; both of its buttons simply close it.
Partial Public Class form_update
    Inherits System.Windows.Forms.Form

    Public main_form As main_form

    Public Sub New(ByVal main_form As main_form)
        MyBase.New()

        Me.main_form = main_form

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub form_update_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The message is a constant, and no update check is made anywhere in this form.
        label_update.Text = "There are no product updates available at this time. Please check again at a later date."
        Me.Text = main_form.product_name & " Updates"
    End Sub

    Private Sub button_update_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles button_update.Click
        Me.Close()
    End Sub

    Private Sub button_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles button_cancel.Click
        Me.Close()
    End Sub
End Class
