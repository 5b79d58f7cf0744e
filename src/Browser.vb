''' <summary>
''' A WebBrowser control that returns True from PreProcessMessage for key-down and key-up messages,
''' system keys included, so they are marked handled before base preprocessing sees them; every
''' other message goes to the base class.
''' </summary>
Public Class Browser
    Inherits WebBrowser


    Public Overrides Function PreProcessMessage(ByRef msg As System.Windows.Forms.Message) As Boolean
        Const WM_KEYDOWN As Integer = &H100
        Const WM_KEYUP As Integer = &H101
        Const WM_SYSKEYDOWN As Integer = &H104
        Const WM_SYSKEYUP As Integer = &H105
        If msg.Msg = WM_KEYDOWN Or _
             msg.Msg = WM_KEYUP Or _
             msg.Msg = WM_SYSKEYDOWN Or _
             msg.Msg = WM_SYSKEYUP Then
            Return True
        Else
            Return MyBase.PreProcessMessage(msg)
        End If
    End Function
End Class
