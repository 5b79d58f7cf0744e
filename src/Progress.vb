' Shows a modal-like progress dialog over main_form, disabling that form and setting a wait cursor
' while work runs. Progress is tracked on a stack of ProgTask levels: Start resets it to one level
' spanning 0..1, Push nests a sub-range, setprogress maps a level's local fraction onto the
' overall bar, and Pop folds a finished level back into its parent. ErrMsg collects messages in an
' expandable panel; Done then leaves the dialog open with a Close button instead of hiding it.
' Long-running callers poll Cancelled, which also pumps window messages.
Imports System.ComponentModel

Partial Public Class Progress
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reading this runs Application.DoEvents first, so a Cancel click queued during a busy loop is
    ''' handled before the flag is returned.
    ''' </summary>
    Public Property Cancelled As Boolean
        Get
            Application.DoEvents()
            Return m_cancelled
        End Get
        Set(value As Boolean)
            m_cancelled = value
        End Set
    End Property
    ''' <summary>
    ''' One nesting level, where Progress is an overall fraction and ProgressStart..ProgressEnd is
    ''' the overall range that this level's local 0..1 maps onto.
    ''' </summary>
    Public Class ProgTask
        Public Progress As Double = 0
        Public ProgressStart As Double
        Public ProgressEnd As Double
        Public Text As String
        Public Sub New(ProgressStart As Double, ProgressEnd As Double, Text As String)
            Me.ProgressStart = ProgressStart
            Me.Progress = ProgressStart
            Me.ProgressEnd = ProgressEnd
            Me.Text = Text
        End Sub
        ''' <summary>
        ''' Maps a local fraction to an overall one: start 0.2, end 0.6, x 0.5 gives 0.2 + 0.5 * 0.4
        ''' = 0.4; a negative x, the default, substitutes Progress.
        ''' </summary>
        Public Function RealProgress(Optional x As Double = -1) As Double
            If x < 0 Then x = Progress
            Return ProgressStart + x * (ProgressEnd - ProgressStart)
        End Function
    End Class
    ''' <summary>
    ''' The last element is the active level; after Start, element 0 spans 0..1 and Pop never
    ''' removes it.
    ''' </summary>
    Private ProgStack() As ProgTask
    Private time_start As Double
    Protected ErrMsgPanelHeight As Integer

    Protected main_form As main_form
    Protected old_cursor As Cursor
    Public m_cancelled As Boolean
    ''' <summary>
    ''' Start sets this to 1 and Done to 0; Busy only tests it for being positive.
    ''' </summary>
    Public m_busy_count As Long

    Public Sub New(ByRef form As main_form)
        MyBase.New()
        m_cancelled = False
        m_busy_count = 0

        Me.main_form = form

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub


    Public Function Busy() As Boolean
        Return (m_busy_count > 0)
    End Function

    Public Sub Start(ByVal title As String, ByVal text As String)
        Me.Text = title
        ReDim ProgStack(0)
        ProgStack(0) = New ProgTask(0, 1, text)
        setprogress(0, text)
        ErrMsgList.Items.Clear()

        old_cursor = main_form.Cursor
        main_form.Cursor = Cursors.WaitCursor
        main_form.Enabled = False
        Show()

        ' An error panel expanded by ErrMsg in an earlier run is collapsed again.
        If ErrMsgPanel.Visible Then
            Size = New Size(Size.Width, Size.Height - ErrMsgPanelHeight)
            ErrMsgPanel.Visible = False
        End If
        time_start = libc.time_libc()
        Cancelled = False
        cmd_cancel.Text = "Cancel"
        m_busy_count = 1
    End Sub

    Public Sub Done()
        setprogress(1)
        m_busy_count = 0
        ' When errors were collected, the dialog stays shown so they can be read, and the
        ' relabelled button later hides it.
        If (ErrMsgList.Items.Count <= 0) Then
            Hide()
            main_form.Enabled = True
            main_form.Cursor = old_cursor
            main_form.BringToFront()
        End If
        cmd_cancel.Text = "Close"
    End Sub

    Public Sub Push(ByVal ProgEnd As Double, ByVal Text As String)
        Dim t As ProgTask
        t = ProgStack(ProgStack.Length - 1)
        ' The child range starts at the parent's current overall progress and ends at ProgEnd
        ' mapped through the parent: parent 0..1 at 0.3 with Push(0.5) gives child 0.3..0.5.
        t = New ProgTask(t.Progress, t.RealProgress(ProgEnd), Text)
        ' The new upper bound equals the old length, so the array grows by exactly one slot.
        ReDim Preserve ProgStack(ProgStack.Length)
        ProgStack(ProgStack.Length - 1) = t
    End Sub

    Public Sub Pop()
        If ProgStack.Length > 1 Then
            ' The parent jumps to the child's range end, so the child's span counts as finished
            ' even if it never reached 1.
            ProgStack(ProgStack.Length - 2).Progress = ProgStack(ProgStack.Length - 1).ProgressEnd
            ReDim Preserve ProgStack(ProgStack.Length - 2)
        End If
        Dim t As ProgTask
        t = ProgStack(ProgStack.Length - 1)
        ' Converts the parent's overall progress back to a local fraction and restores the
        ' parent's text.
        setprogress((t.Progress - t.ProgressStart) / (t.ProgressEnd - t.ProgressStart), t.Text)
    End Sub

    Public Sub setprogress(ByVal value As Double, Optional ByVal text As String = Nothing)
        Dim cur_perc As Double
        Dim days As Integer

        If value < 0 Then
            ProgBar.Visible = False
        Else
            If value > 1 Then value = 1
            ' For a child spanning 0.3..0.5, a local 0.5 becomes 0.4 overall, which is stored and
            ' sets the bar to 40% of Maximum.
            value = ProgStack(ProgStack.Length - 1).RealProgress(value)
            ProgStack(ProgStack.Length - 1).Progress = value

            cur_perc = ProgBar.Value / ProgBar.Maximum
            If (value < cur_perc) Then days = 1
            ProgBar.Value = CInt(IIf(value > 1, ProgBar.Maximum, value * ProgBar.Maximum))
            If value > 0 Then
                lbl_eta.Text = Format(CInt(value * 100), "00") & "% Completed"
            Else
                lbl_eta.Text = ""
            End If

        End If
        ' Repaints at once, since the caller's work loop is not letting the message queue run.
        Refresh()
        If Not (text Is Nothing) Then Message = text
    End Sub

    Public Property Message() As String
        Get
            Return ProgLabel.Text
        End Get
        Set(ByVal Value As String)
            ProgLabel.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Records the panel's designer height before collapsing it; ErrMsg and Start grow and shrink
    ''' the form by this amount.
    ''' </summary>
    Private Sub form_prog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lbl_eta.Text = ""
        ResizeRedraw = True
        If ErrMsgPanel.Visible Then
            ErrMsgPanelHeight = ErrMsgPanel.Size.Height
            Size = New Size(Size.Width, Size.Height - ErrMsgPanelHeight)
            ErrMsgPanel.Visible = False
        End If
    End Sub

    Private Sub cmd_ok_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Hide()
        main_form.Enabled = True
        main_form.Cursor = old_cursor
        main_form.BringToFront()
    End Sub

    ''' <summary>
    ''' This button also acts as Close after Done, so Cancelled is only raised while work is
    ''' running.
    ''' </summary>
    Private Sub cmd_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_cancel.Click
        If Busy() Then
            Cancelled = True
        End If
        Hide()
        main_form.Enabled = True
        main_form.Cursor = old_cursor
        main_form.BringToFront()
    End Sub

    Private Sub Progress_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Me.Hide()
        main_form.Enabled = True
        main_form.Cursor = old_cursor
        main_form.BringToFront()
        ' Closing is cancelled so the form is only hidden and the same instance can be shown
        ' again.
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Grows the form only the first time the panel appears, and keeps main_form disabled while the
    ''' messages are shown.
    ''' </summary>
    Public Sub ErrMsg(ByVal errmsg As String, Optional ByVal title As String = "")
        ErrMsgList.Items.Add(errmsg)
        If Not ErrMsgPanel.Visible Then
            ErrMsgPanel.Visible = True
            Me.Size = New System.Drawing.Size(Me.Size.Width, Me.Size.Height + ErrMsgPanelHeight)
        End If
        main_form.Enabled = False
        Me.Show()
    End Sub

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub
End Class
