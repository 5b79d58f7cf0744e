Option Explicit On 

Module libc

    Declare Function time_libc Lib "libc" Alias "time_libc" () As Double
    Declare Function fopen_libc Lib "libc" Alias "fopen_libc" (ByVal path As String, ByVal mode As String) As Integer
    Declare Function fclose_libc Lib "libc" Alias "fclose_libc" (ByVal f As Integer) As Integer
    Declare Function fwrite_libc Lib "libc" Alias "fwrite_libc" (ByVal f As Integer, ByVal buf As String, ByVal n As Integer) As Integer
    Declare Function fwrite_tm Lib "libc" Alias "fwrite_tm" (ByVal f As Integer, ByVal tm As struct_tm) As Integer
    Declare Function mktime_libc Lib "libc" Alias "mktime_libc" (ByRef tm As struct_tm) As Integer
    Declare Function mkgmtime_libc Lib "libc" Alias "mkgmtime_libc" (ByRef tm As struct_tm) As Integer
    Declare Function localtime_libc Lib "libc" Alias "localtime_libc" (ByVal t As Integer, ByRef tm As struct_tm) As Integer
    Declare Function gmtime_libc Lib "libc" Alias "gmtime_libc" (ByVal t As Integer, ByRef tm As struct_tm) As Integer
    Declare Function localtime_offset Lib "libc" Alias "localtime_offset" () As Integer
    Declare Function ctime_libc Lib "libc" Alias "ctime_libc" (ByVal t As Integer, ByVal s As String, ByVal n As Integer) As Integer
    Declare Function floor_libc Lib "libc" Alias "floor_libc" (ByVal d As Double) As Integer
    Declare Function strftime_libc Lib "libc" Alias "strftime_libc" (ByVal dest As String, ByVal n As Integer, ByVal fmt As String, ByRef tm As struct_tm) As Integer

    Declare Auto Function GetSystemDirectory Lib "kernel32.dll" Alias "GetSystemDirectory" (ByVal lpBuffer As String, ByVal uSize As Integer) As Integer
    Declare Auto Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileString" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Declare Auto Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileString" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Sub tm_pack(ByRef tm As struct_tm, ByVal sec As Integer, ByVal min As Integer, ByVal hour As Integer, ByVal mday As Integer, ByVal mon As Integer, ByVal year As Integer)
        tm.tm_sec = sec
        tm.tm_min = min
        tm.tm_hour = hour
        tm.tm_mday = mday
        ' tm_mon counts from 0 and tm_year counts years since 1900, so a 1-based month 1 becomes
        ' 0.
        tm.tm_mon = mon - 1
        tm.tm_year = year - 1900
        tm.tm_wday = 0
        tm.tm_yday = 0
        ' -1 lets the conversion routine work out daylight saving itself instead of forcing it on
        ' or off.
        tm.tm_isdst = -1
    End Sub

    ''' <summary>
    ''' Cuts at the first null, dropping the buffer padding after native output; a string without a
    ''' null stays unchanged.
    ''' </summary>
    Sub ctrim(ByRef s As String)
        Dim i As Long
        i = InStr(s, vbNullChar)
        If i > 0 Then
            s = Left(s, i - 1)
        End If
    End Sub

    Function ctime_vb(ByVal t As Long) As String

        ' The null-filled buffer gives the native call room to write, and ctrim then drops the
        ' unused tail.
        Dim s As String = StrDup(4096, vbNullChar)
        ctime_libc(t, s, Len(s))
        ctrim(s)
        ctime_vb = s

    End Function
    Function strftime_t(ByVal fmt As String, ByVal t As Double) As String

        Dim s As String = StrDup(4096, vbNullChar)
        Dim tm As struct_tm
        ' Breaks the time down as UTC, so the text carries no local offset.
        gmtime_libc(t, tm)
        strftime_libc(s, s.Length, fmt, tm)
        ctrim(s)
        strftime_t = s

    End Function

    Function GetSysDir() As String

        Dim s As String
        s = StrDup(4096, vbNullChar)
        GetSystemDirectory(s, Len(s))
        ctrim(s)
        GetSysDir = s

    End Function

    Function GetIni(ByVal section As String, ByVal key As String, ByVal defaultval As String, ByVal ini As String) As String
        Dim s As String
        s = StrDup(4096, vbNullChar)
        ' A missing section or key yields the default; longer values are cut to fit the buffer.
        GetPrivateProfileString(section, key, defaultval, s, s.Length, ini)
        ctrim(s)
        GetIni = s
    End Function

End Module
