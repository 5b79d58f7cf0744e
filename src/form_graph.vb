''' <summary>
''' An empty Windows form whose Load handler does no work.
''' </summary>
Public Class form_graph
    Inherits System.Windows.Forms.Form

    Private Sub form_graph_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
