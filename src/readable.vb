''' <summary>
''' Formats byte counts, durations in seconds and time values as short display strings.
''' </summary>
Module readable

    Function readable_bytes(ByVal l As Double) As String
        Dim bytes As String
        ' The unit changes at 1000 bytes, 100 KB and 100 MB, with decimal divisors, so 1500 gives
        ' "1.50 KB" and 250000 gives "0.25 MB".
        If l < 1000 Then
            bytes = "Bytes"
        ElseIf l < 100000 Then
            bytes = "KB"
            l = l / 1000
        ElseIf l < 100000000 Then
            bytes = "MB"
            l = l / 1000000
        Else
            bytes = "GB"
            l = l / 1000000000
        End If
        Return Format(l, "#0.00 ") & bytes
    End Function

    Function readable_duration(ByVal t As Double) As String
        ' 3725 seconds splits into 1 hour, 2 minutes and 5 seconds, giving "01:02:05"; under an
        ' hour the hours part is left out, so 125 gives "02:05".
        Dim hours As Int64 = floor_libc(t / 3600)
        t = t - hours * 3600
        Dim minutes As Int64 = floor_libc(t / 60)
        t = t - minutes * 60
        Dim seconds As Int64 = t
        readable_duration = ""
        If hours > 0 Then readable_duration = readable_duration & Format(hours, "00:")
        readable_duration = readable_duration & Format(minutes, "00:") & Format(seconds, "00")
    End Function

    Function readable_date(ByVal t As Double) As String
        Return strftime_t("%b %d %Y", t)
    End Function

    Function readable_time(ByVal t As Double) As String
        Return strftime_t("%I:%M:%S%p", t)
    End Function

    Function readable_datetime(ByVal t As Double) As String
        ' The time comes before the date, separated by a space.
        Return readable_time(t) + " " + readable_date(t)
    End Function

End Module
