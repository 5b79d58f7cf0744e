''' <summary>
''' Shows an nrows by ncols grid of cells that can be toggled, with their on/off states packed into
''' the on_bits integer at one bit per cell, index row * ncols + col. A left-button press records
''' the cell under the mouse. The matching release toggles that cell's bit, repaints and raises
''' Changed only if it lands in the same cell, so dragging off a cell cancels the toggle. set_on
''' replaces the whole mask and repaints without raising Changed, and painting chooses each cell's
''' brush and pen from is_on.
''' </summary>
Public Class MotionGrid

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Event Changed(ByVal sender As Object, ByVal e As System.EventArgs)

    Public nrows As Integer = 4
    Public ncols As Integer = 4

    Protected mouse_row As Integer
    Protected mouse_col As Integer

    Public on_bits As Integer
    ''' <summary>
    ''' On cells get a half-transparent green fill (alpha 127) and off cells an opaque black one,
    ''' and both get a green outline.
    ''' </summary>
    Public on_brush As Brush = New SolidBrush(Color.FromArgb(127, 0, 255, 0))
    Public on_pen As Pen = New Pen(Color.FromArgb(255, 0, 255, 0))
    Public off_brush As Brush = New SolidBrush(Color.FromArgb(255, 0, 0, 0))
    Public off_pen As Pen = New Pen(Color.FromArgb(255, 0, 255, 0))

    Public Sub set_on(ByVal bits As Integer)
        on_bits = bits
        grid.Invalidate()
    End Sub

    ''' <summary>
    ''' Cell (1, 2) in a 4-column grid is bit 6, value 64. The power is computed as a Double and
    ''' converted to Integer, so the grid must have at most 31 cells for the value to fit.
    ''' </summary>
    Public Function bit_rowcol(ByVal row As Integer, ByVal col As Integer) As Integer
        Return 2 ^ (row * ncols + col)
    End Function

    Public Function is_on(ByVal row As Integer, ByVal col As Integer) As Boolean
        Dim bitrc As Integer = bit_rowcol(row, col)
        Return (on_bits And bitrc) = bitrc
    End Function

    Private Sub mouse_to_rowcol(ByVal x As Integer, ByVal y As Integer, ByRef row As Integer, ByRef col As Integer)
        ' The cell size here is a fractional Double: with height 100 and 4 rows, y = 60 gives 60 /
        ' 25 = 2.4 before floor_libc.
        row = floor_libc(y / (grid.Size.Height / nrows))
        col = floor_libc(x / (grid.Size.Width / ncols))
    End Sub

    Private Sub grid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grid.MouseDown
        If Not e.Button = MouseButtons.Left Then
        Else
            mouse_to_rowcol(e.X, e.Y, mouse_row, mouse_col)
        End If
    End Sub

    Private Sub grid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grid.MouseUp
        If Not e.Button = MouseButtons.Left Then
        Else
            Dim mouseup_row As Integer
            Dim mouseup_col As Integer
            mouse_to_rowcol(e.X, e.Y, mouseup_row, mouseup_col)
            If mouseup_row <> mouse_row Or mouseup_col <> mouse_col Then
            Else
                Dim bitrc As Integer
                bitrc = bit_rowcol(mouseup_row, mouseup_col)
                on_bits = on_bits Xor bitrc
                grid.Invalidate()
                RaiseEvent Changed(Me, e)
            End If
        End If
    End Sub

    Private Sub grid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles grid.Paint
        ' Cell sizes are rounded to whole pixels, so with width 102 and 4 columns, 25.5 rounds to
        ' even and each cell is 26 wide.
        Dim cellwidth As Integer = grid.Size.Width / ncols
        Dim cellheight As Integer = grid.Size.Height / nrows
        Dim g As Graphics = e.Graphics
        Dim col As Integer
        Dim row As Integer
        For row = 0 To nrows - 1
            For col = 0 To ncols - 1
                Dim rect As Rectangle
                rect = New System.Drawing.Rectangle(col * cellwidth, row * cellheight, cellwidth, cellheight)
                Dim cell_brush As Brush
                Dim cell_pen As Pen
                If is_on(row, col) Then
                    cell_brush = on_brush
                    cell_pen = on_pen
                Else
                    cell_brush = off_brush
                    cell_pen = off_pen
                End If
                g.FillRectangle(cell_brush, rect)
                g.DrawRectangle(cell_pen, rect)
            Next
        Next
    End Sub

    Private Sub grid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles grid.Click

    End Sub
End Class
