Partial Class clear_panel
   inherits System.Windows.Forms.Control

   Private components As System.ComponentModel.IContainer

   Protected Overloads Overrides Sub Dispose(disposing As Boolean)
      If disposing Then
         If Not components Is Nothing Then
            components.Dispose()
         End If
      End If
      MyBase.Dispose(disposing)
   End Sub

   <DebuggerStepThrough()> _
   private sub InitializeComponent()
      components = New System.ComponentModel.Container
   end sub

End Class
