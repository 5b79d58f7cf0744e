Imports System.Drawing.Color

Public class clear_panel

   public back_bmp As System.Drawing.Image

   public sub new()
      MyBase.new()
      InitializeComponent()
   end sub

   Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
      ' back_bmp must already exist. The Resize handler creates it only once both dimensions are
      ' positive.
      Dim back_gr As Graphics = Graphics.FromImage(back_bmp)
      ' clear old off screen image
      back_gr.FillRectangle(Brushes.Black, New Rectangle(New Point(0, 0), back_bmp.Size))
      ' let the Control draw in the off screen bitmap
      MyBase.OnPaint(New PaintEventArgs(back_gr, pe.ClipRectangle))
      ' now draw the off screen buffer to the target graphics object
      ' passed in to us
      pe.Graphics.DrawImage(back_bmp, 0, 0)
      back_gr.Dispose()
      ' note we don't dispose the back_bmp as we will reuse this
      ' on the next Paint
   End Sub

   ' never erase the background since we will be drawing every pixel
   Protected Overrides Sub OnPaintBackground(pevent As System.Windows.Forms.PaintEventArgs)
   End Sub

   Private Sub clear_panel_Resize(sender As Object, e As EventArgs) Handles Me.Resize
      If Size.Width > 0 And Size.Height > 0 Then
         ' The bitmap only ever grows, so after shrinking it can be larger than the control.
         ' Drawing at 0,0 then shows only its top-left part.
         If back_bmp Is Nothing OrElse (Width > back_bmp.Size.Width Or Height > back_bmp.Size.Height) Then
            ' only make the back_bmp bigger or when we don't have one yet
            If back_bmp IsNot Nothing Then back_bmp.Dispose()
            back_bmp = New System.Drawing.Bitmap(Size.Width, Size.Height)
         End If
      End If
   End Sub
End class
