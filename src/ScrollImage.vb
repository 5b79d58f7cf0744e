' A user control that shows a background image, and an optional foreground image, inside an inner
' panel with a horizontal and a vertical scroll bar. Setting either image runs
' image_scroll_adjust, which shows or hides each bar, sets its range and step sizes, and lays out
' the panel and bars. Painting draws the visible slice of the background, then shifts the Graphics
' by the scroll offsets so PanelPaintBG and PanelPaintFG handlers draw in image coordinates, with
' the foreground drawn between them. Panel mouse events are raised again with image coordinates,
' and moving the pointer past the panel's edge starts a timer that scrolls toward it.
Imports System.Drawing.Drawing2D

Public Class ScrollImage

    ''' <summary>
    ''' Every Panel event is raised with this control as sender; the down, move and up events carry
    ''' image coordinates, while enter, leave and double-click pass the panel's arguments unchanged.
    ''' </summary>
    Public Event PanelPaintBG(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
    Public Event PanelPaintFG(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
    Public Event PanelMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event PanelMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event PanelMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event PanelMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event PanelMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event PanelDblClk(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' The scroll ranges come from this image's size; while it is Nothing, image_scroll_adjust and
    ''' EnsureVisible return at once.
    ''' </summary>
    Protected image_bg As Image
    Public Property ImageBG() As Image
        Get
            Return image_bg
        End Get

        Set(ByVal Value As Image)
            ' The bars are adjusted before Refresh so the repaint already uses the new layout and
            ' ranges.
            image_bg = Value
            image_scroll_adjust()
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' The foreground never affects the scroll ranges; it is drawn over the background after
    ''' PanelPaintBG and before PanelPaintFG.
    ''' </summary>
    Protected image_fg As Image
    Public Property ImageFG() As Image
        Get
            Return image_fg
        End Get

        Set(ByVal Value As Image)
            image_fg = Value
            image_scroll_adjust()
            Me.Refresh()
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Adds the scroll offsets: panel point (10,20) with bar values (100,50) becomes image point
    ''' (110,70).
    ''' </summary>
    Public Function PanelToImage(ByVal p As Point) As Point
        Return New Point(p.X + image_scroll_x.Value, p.Y + image_scroll_y.Value)
    End Function

    Private Sub image_scroll_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles image_scroll_y.Scroll, image_scroll_x.Scroll
        image_panel.Invalidate()
    End Sub

    Private Sub image_panel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles image_panel.Resize
        image_scroll_adjust()
    End Sub

    ''' <summary>
    ''' Takes image coordinates and undoes PanelToImage before converting through the panel: image
    ''' (110,70) with offsets (100,50) becomes panel (10,20), then screen.
    ''' </summary>
    Public Function PointToScreen(ByVal p As Point) As Point
        p.X -= image_scroll_x.Value
        p.Y -= image_scroll_y.Value
        Return image_panel.PointToScreen(p)
    End Function

    ''' <summary>
    ''' The panel has to be invalidated as well, because the image and the handlers' drawing are
    ''' painted there and not on this control.
    ''' </summary>
    Public Overloads Sub Invalidate()
        MyBase.Invalidate()
        Me.image_panel.Invalidate()
    End Sub

    ''' <summary>
    ''' Capture is forwarded to the panel, whose mouse events drive the Panel events and the edge
    ''' auto-scroll.
    ''' </summary>
    Public Property Capture() As Boolean
        Get
            Return Me.image_panel.Capture
        End Get
        Set(ByVal Value As Boolean)
            Me.image_panel.Capture = Value
        End Set
    End Property

    ''' <summary>
    ''' X and Y are image coordinates. When X falls outside the range from the bar value to value
    ''' plus panel width, the view scrolls so X sits 50 pixels from the left edge. For example,
    ''' X=500, value 0 and width 300 give a new value of 450. Y works the same way with a 14-pixel
    ''' margin.
    ''' </summary>
    Public Sub EnsureVisible(ByVal X As Integer, ByVal Y As Integer)
        If Me.image_bg Is Nothing Then
            Return
        End If

        Dim flag As Boolean = False
        If ((X < Me.image_scroll_x.Value) Or (X > (Me.image_scroll_x.Value + Me.image_panel.Size.Width))) Then
            X = X - 50
            ' Clamping keeps the assignment within Minimum..Maximum; ScrollBar.Value throws
            ' outside that range.
            If (X < Me.image_scroll_x.Minimum) Then
                X = Me.image_scroll_x.Minimum
            End If
            If (X > Me.image_scroll_x.Maximum) Then
                X = Me.image_scroll_x.Maximum
            End If
            Me.image_scroll_x.Value = X
            flag = True
        End If

        If ((Y < Me.image_scroll_y.Value) Or (Y > (Me.image_scroll_y.Value + Me.image_panel.Size.Height))) Then
            Y = Y - 14
            If (Y < Me.image_scroll_y.Minimum) Then
                Y = Me.image_scroll_y.Minimum
            End If
            If (Y > Me.image_scroll_y.Maximum) Then
                Y = Me.image_scroll_y.Maximum
            End If
            Me.image_scroll_y.Value = Y
            flag = True
        End If

        ' Repainting happens only when at least one bar moved.
        If flag = True Then
            Me.Invalidate()
        End If
    End Sub

    Private Sub image_scroll_adjust()
        'image_panel_Resize() will be called from the changes to the dockstyles
        'of image_scroll_x and image_scroll_y. So lock the subroutine any to
        'prevent any infinate recursion

        Static entered_func As Boolean = False

        If Me.image_bg Is Nothing Then
            Return
        End If

        If entered_func = True Then
            Return
        End If
        entered_func = True

        Try
            ' The horizontal bar is hidden when the image fits the panel's width, or when the
            ' control is no taller than the bar; the panel then takes the full height. Otherwise
            ' the panel loses the bar's height and the range becomes 0 to the image width.
            If Me.image_bg.Width <= Me.image_panel.Size.Width Or Me.Size.Height <= image_scroll_x.Size.Height Then
                Me.image_scroll_x.Visible = False
                Me.image_panel.Size = New Size(Me.image_panel.Size.Width, Me.Size.Height)
            Else
                Me.image_scroll_x.Visible = True
                Me.image_panel.Size = New Size(Me.image_panel.Size.Width, Me.Size.Height - image_scroll_x.Size.Height)
                Me.image_scroll_x.Minimum = 0
                Me.image_scroll_x.Maximum = Me.image_bg.Width
                ' The Double products are rounded on assignment. A 300-pixel panel gives
                ' LargeChange 240 and SmallChange 30, while a 4-pixel panel gives 0.4, which
                ' rounds to 0, so SmallChange is forced to 1.
                Me.image_scroll_x.LargeChange = Me.image_panel.Size.Width * 0.8
                Me.image_scroll_x.SmallChange = Me.image_panel.Size.Width * 0.1
                If Me.image_scroll_x.SmallChange <= 0 Then
                    Me.image_scroll_x.SmallChange = 1
                End If
            End If

            ' This test uses the panel height just set above, so a visible horizontal bar counts
            ' against the vertical space before this bar is decided.
            If Me.image_bg.Height <= Me.image_panel.Size.Height Or Me.Size.Width <= image_scroll_y.Size.Width Then
                Me.image_scroll_y.Visible = False
                Me.image_panel.Size = New Size(Me.Size.Width, Me.image_panel.Size.Height)
            Else
                Me.image_scroll_y.Visible = True
                Me.image_panel.Size = New Size(Me.Size.Width - image_scroll_y.Size.Width, Me.image_panel.Size.Height)
                Me.image_scroll_y.Minimum = 0
                Me.image_scroll_y.Maximum = Me.image_bg.Height
                Me.image_scroll_y.LargeChange = Me.image_panel.Size.Height * 0.8
                Me.image_scroll_y.SmallChange = Me.image_panel.Size.Height * 0.1
                If Me.image_scroll_y.SmallChange <= 0 Then
                    Me.image_scroll_y.SmallChange = 1
                End If
            End If

            ' The bars are placed along the bottom and right edges and sized to the panel, so they
            ' do not cross into the corner; this runs whether or not they are visible.
            Me.image_scroll_x.Location = New Point(0, Me.Size.Height - image_scroll_x.Size.Height)
            Me.image_scroll_x.Size = New Size(Me.image_panel.Size.Width, image_scroll_x.Size.Height)

            Me.image_scroll_y.Location = New Point(Me.Size.Width - image_scroll_y.Size.Width, 0)
            Me.image_scroll_y.Size = New Size(image_scroll_y.Size.Width, Me.image_panel.Size.Height)

        Catch ex As Exception
            ' The guard is cleared before rethrowing; otherwise every later call would return
            ' early and layout would stop updating.
            entered_func = False
            Throw ex
        End Try

        entered_func = False
    End Sub

    Private Sub image_panel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles image_panel.Paint
        Dim panel_translate As New Matrix
        Dim panel_bounds As Rectangle
        Dim image_translate As New Matrix

        ' The rectangle of image pixels currently in view: it starts at the bar values and has the
        ' panel's size.
        panel_bounds = New Rectangle(image_scroll_x.Value, image_scroll_y.Value, _
                                   image_panel.Size.Width, image_panel.Size.Height)

        panel_translate.Translate(-panel_bounds.Left, -panel_bounds.Top)
        image_translate.Translate(panel_bounds.Left, panel_bounds.Top)

        If Not (Me.image_bg Is Nothing) Then
            ' Copies the source slice at the bar values onto a rectangle at the panel's Location
            ' with the panel's size, so the background is drawn without any transform.
            e.Graphics.DrawImage(Me.image_bg, New Rectangle(Me.image_panel.Location, Me.image_panel.Size), _
                                 image_scroll_x.Value, image_scroll_y.Value, Me.image_panel.Size.Width, Me.image_panel.Size.Height, _
                                 GraphicsUnit.Pixel)
        End If

        ' From here the Graphics is shifted by minus the scroll offsets, so a handler drawing at
        ' image (110,70) with offsets (100,50) lands at panel (10,20).
        e.Graphics.MultiplyTransform(panel_translate)

        RaiseEvent PanelPaintBG(Me, e)

        If Not (Me.image_fg Is Nothing) Then
            ' The shift is undone so the foreground slice lines up with the background, then
            ' reapplied so PanelPaintFG handlers also draw in image coordinates.
            e.Graphics.MultiplyTransform(image_translate)
            e.Graphics.DrawImage(Me.image_fg, New Rectangle(Me.image_panel.Location, Me.image_panel.Size), _
                                 image_scroll_x.Value, image_scroll_y.Value, Me.image_panel.Size.Width, Me.image_panel.Size.Height, _
                                 GraphicsUnit.Pixel)
            e.Graphics.MultiplyTransform(panel_translate)
        End If

        RaiseEvent PanelPaintFG(Me, e)
        ' The Graphics keeps its own copy of the multiplied transform, so the matrices can be
        ' released here.
        panel_translate.Dispose()
        image_translate.Dispose()
    End Sub

    Private Sub image_panel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles image_panel.MouseEnter
        RaiseEvent PanelMouseEnter(Me, e)
    End Sub

    Private Sub image_panel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles image_panel.MouseLeave
        RaiseEvent PanelMouseLeave(Me, e)
    End Sub

    Private Sub image_panel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles image_panel.MouseDown
        Dim p As New Point(e.X, e.Y)
        p = Me.PanelToImage(p)

        ' A new MouseEventArgs carries the converted point with the original button, click count
        ' and wheel delta.
        RaiseEvent PanelMouseDown(Me, New System.Windows.Forms.MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta))
    End Sub

    Private Sub image_panel_DblClk(ByVal sender As Object, ByVal e As System.EventArgs) Handles image_panel.DoubleClick
        RaiseEvent PanelDblClk(Me, e)
    End Sub

    ''' <summary>
    ''' This holds the last MouseMove arguments, in panel coordinates, while the pointer was outside
    ''' the panel, and is Nothing while it is inside; the timer reads it.
    ''' </summary>
    Private scroll_mouse_pos As System.Windows.Forms.MouseEventArgs

    ''' <summary>
    ''' Each tick moves every visible bar one SmallChange toward the side the pointer is past,
    ''' clamps it to Minimum..Maximum, and repaints only on change. For example, value 450,
    ''' SmallChange 30 and Maximum 500 give 480, then 500, and the value stays there after that.
    ''' With nothing stored, the timer turns itself off.
    ''' </summary>
    Private Sub scroll_timer_Tick(ByVal sender As Object, ByVal te As System.EventArgs) Handles scroll_timer.Tick
        Dim new_value As Double

        If scroll_mouse_pos Is Nothing Then
            Me.scroll_timer.Enabled = False
            Return
        End If

        If image_scroll_x.Visible Then
            new_value = Me.image_scroll_x.Value
            If (scroll_mouse_pos.X > Me.image_panel.Size.Width) Then
                new_value = Me.image_scroll_x.Value + Me.image_scroll_x.SmallChange
            End If
            If scroll_mouse_pos.X < 0 Then
                new_value = Me.image_scroll_x.Value - Me.image_scroll_x.SmallChange
            End If
            If new_value > Me.image_scroll_x.Maximum Then
                new_value = Me.image_scroll_x.Maximum
            End If
            If new_value < Me.image_scroll_x.Minimum Then
                new_value = Me.image_scroll_x.Minimum
            End If
            If new_value <> Me.image_scroll_x.Value Then
                Me.image_scroll_x.Value = new_value
                Me.image_panel.Invalidate()
            End If
        End If

        If image_scroll_y.Visible Then
            new_value = Me.image_scroll_y.Value
            If (scroll_mouse_pos.Y > Me.image_panel.Size.Height) Then
                new_value = Me.image_scroll_y.Value + Me.image_scroll_y.SmallChange
            End If
            If scroll_mouse_pos.Y < 0 Then
                new_value = Me.image_scroll_y.Value - Me.image_scroll_y.SmallChange
            End If
            If new_value > Me.image_scroll_y.Maximum Then
                new_value = Me.image_scroll_y.Maximum
            End If
            If new_value < Me.image_scroll_y.Minimum Then
                new_value = Me.image_scroll_y.Minimum
            End If
            If new_value <> Me.image_scroll_y.Value Then
                Me.image_scroll_y.Value = new_value
                Me.image_panel.Invalidate()
            End If
        End If
    End Sub

    Private Sub image_panel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles image_panel.MouseMove
        ' A pointer outside the panel's bounds, such as during a drag, turns on edge scrolling;
        ' moving back inside stops it.
        If e.X < 0 Or e.X > Me.image_panel.Size.Width Or e.Y < 0 Or e.Y > Me.image_panel.Size.Height Then
            scroll_mouse_pos = e
            scroll_timer.Enabled = True
        Else
            scroll_timer.Enabled = False
            scroll_mouse_pos = Nothing
        End If

        Dim p As New Point(e.X, e.Y)
        p = Me.PanelToImage(p)

        RaiseEvent PanelMouseMove(Me, New System.Windows.Forms.MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta))
    End Sub

    Private Sub image_panel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles image_panel.MouseUp
        Dim p As New Point(e.X, e.Y)
        p = Me.PanelToImage(p)

        ' Raised in image coordinates, like PanelMouseDown.
        RaiseEvent PanelMouseUp(Me, New System.Windows.Forms.MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta))
    End Sub

    Private Sub ScrollImage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub image_panel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles image_panel.Click

    End Sub
End Class
