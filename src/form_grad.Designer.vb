Partial Class form_grad
    Inherits System.Windows.Forms.Form

#Region " Destructors "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region " Windows Form Designer generated variable "

    Private components As System.ComponentModel.IContainer

#End Region

#Region " Form Initialization "

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'form_grad
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(424, 254)
        Me.Name = "form_grad"
        Me.Text = "form_grad"

    End Sub

#End Region

End Class
