' Form whose background is painted as a horizontal gradient from red to lime green across its
' client area, and repainted whenever it is resized.
#Region " Imports "

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

#End Region

Public Class form_grad

#Region " Constructors "

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

#End Region

#Region " Protected Methods "

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The brush is built once, on first paint, from the client width at that moment, and it is
        ' reused for every later paint.
        Static brush As Brush = Nothing
        If (brush Is Nothing) Then
            brush = New System.Drawing.Drawing2D.LinearGradientBrush( _
                New Point(0, 0), _
                New Point(Me.ClientSize.Width, 0), _
                Color.Red, Color.LimeGreen _
                )
        End If
        e.Graphics.FillRectangle(brush, Me.ClientRectangle)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        ' Invalidating the whole client area makes the full background repaint on resize, not only
        ' the newly exposed strip.
        Me.Invalidate(Me.ClientRectangle)
        MyBase.OnResize(e)
    End Sub

#End Region

    Private Sub form_grad_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
