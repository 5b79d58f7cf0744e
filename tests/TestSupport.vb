Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A shown main window, with a new test recording opened in it unless open is False; both go
''' when the test is disposed.
''' </summary>
Public Class RecordingFixture
    Implements IDisposable

    Public ReadOnly rec As TestRecording
    Public ReadOnly f As main_form

    Public Sub New(Optional ByVal open As Boolean = True, Optional ByVal withGps As Boolean = True)
        rec = New TestRecording(withGps)
        f = StartMainForm()
        If open Then f.file_open({rec.Root})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        f.Close()
        rec.Delete()
    End Sub
End Class

''' <summary>
''' Starts the real main window as Sub Main does and reaches its members the way the program's
''' own code does.
''' </summary>
Public Module TestSupport

    ''' <summary>A new main window, shown; the settings are cleared first unless keepSettings.
    ''' The runner's own command line is not opened.</summary>
    Public Function StartMainForm(Optional ByVal keepSettings As Boolean = False) As main_form
        If Not keepSettings Then Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\Zalratix", False)
        Dim f As New main_form()
        f.GetType().GetField("m_bHasBeenActivated", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, True)
        f.Show()
        Pump()
        Return f
    End Function

    Public Sub Pump(Optional ByVal times As Integer = 5)
        For i As Integer = 1 To times
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    ''' <summary>Runs act on the first modal dialog of type T that opens, as a user would.</summary>
    Public Sub WhenShown(Of T As Form)(ByVal act As Action(Of T))
        Dim before = Application.OpenForms.OfType(Of T)().ToList()
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(d) d.Visible AndAlso Not before.Contains(d))
                                   If dialog Is Nothing Then Return
                                   timer.Stop()
                                   act(dialog)
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>The loaded clip of video\ (the one with an .smi) of this bus.</summary>
    Public Function VideoClipOf(ByVal f As main_form, ByVal busid As String) As VideoClip
        For Each b As BusVideos In Field(f, "bus_clips")
            For Each c As VideoClip In b.clips
                If c.busid = busid AndAlso c.path_smi <> "" Then Return c
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>A member of the form, private or not.</summary>
    Public Function Field(ByVal o As Object, ByVal name As String) As Object
        Return o.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o)
    End Function

    Public Function Invoke(ByVal o As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(o, args)
    End Function

End Module
