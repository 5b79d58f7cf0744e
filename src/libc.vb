' Wraps native time, file and formatting calls from a library loaded as "libc" and three kernel32
' calls, and holds three public Char tables. ctime_vb, strftime_t, GetSysDir and GetIni each
' allocate a 4096-character String of NULs, let a native call write into it, and cut it at the
' first NUL with ctrim. ags_sqlite uses the same ctrim step for result cells. tm_pack turns
' calendar values into C struct tm conventions for the calls that take a struct_tm.
Option Explicit On

''' <summary>
''' Module members are shared and reachable without qualification from other files, which is how
''' ags_sqlite calls ctrim.
''' </summary>
Module libc

    ' output all 255 chars
    Public rawchars As Char() = New Char() {Chr(&H0), Chr(&H1), Chr(&H2), Chr(&H3), Chr(&H4), Chr(&H5), Chr(&H6), Chr(&H7), Chr(&H8), Chr(&H9), _
        Chr(&HA), Chr(&HB), Chr(&HC), Chr(&HD), Chr(&HE), Chr(&HF), _
        Chr(&H10), Chr(&H11), Chr(&H12), Chr(&H13), Chr(&H14), Chr(&H15), Chr(&H16), Chr(&H17), Chr(&H18), Chr(&H19), _
        Chr(&H1A), Chr(&H1B), Chr(&H1C), Chr(&H1D), Chr(&H1E), Chr(&H1F), _
        Chr(&H20), Chr(&H21), Chr(&H22), Chr(&H23), Chr(&H24), Chr(&H25), Chr(&H26), Chr(&H27), Chr(&H28), Chr(&H29), _
        Chr(&H2A), Chr(&H2B), Chr(&H2C), Chr(&H2D), Chr(&H2E), Chr(&H2F), Chr(&H30), Chr(&H31), Chr(&H32), Chr(&H33), _
        Chr(&H34), Chr(&H35), Chr(&H36), Chr(&H37), Chr(&H38), Chr(&H39), Chr(&H3A), Chr(&H3B), Chr(&H3C), Chr(&H3D), _
        Chr(&H3E), Chr(&H3F), Chr(&H40), Chr(&H41), Chr(&H42), Chr(&H43), Chr(&H44), Chr(&H45), Chr(&H46), Chr(&H47), _
        Chr(&H48), Chr(&H49), Chr(&H4A), Chr(&H4B), Chr(&H4C), Chr(&H4D), Chr(&H4E), Chr(&H4F), Chr(&H50), Chr(&H51), _
        Chr(&H52), Chr(&H53), Chr(&H54), Chr(&H55), Chr(&H56), Chr(&H57), Chr(&H58), Chr(&H59), Chr(&H5A), Chr(&H5B), _
        Chr(&H5C), Chr(&H5D), Chr(&H5E), Chr(&H5F), Chr(&H60), Chr(&H61), Chr(&H62), Chr(&H63), Chr(&H64), Chr(&H65), _
        Chr(&H66), Chr(&H67), Chr(&H68), Chr(&H69), Chr(&H6A), Chr(&H6B), Chr(&H6C), Chr(&H6D), Chr(&H6E), Chr(&H6F), _
        Chr(&H70), Chr(&H71), Chr(&H72), Chr(&H73), Chr(&H74), Chr(&H75), Chr(&H76), Chr(&H77), Chr(&H78), Chr(&H79), _
        Chr(&H7A), Chr(&H7B), Chr(&H7C), Chr(&H7D), Chr(&H7E), Chr(&H7F), Chr(&H80), Chr(&H81), Chr(&H82), Chr(&H83), _
        Chr(&H84), Chr(&H85), Chr(&H86), Chr(&H87), Chr(&H88), Chr(&H89), Chr(&H8A), Chr(&H8B), Chr(&H8C), Chr(&H8D), _
        Chr(&H8E), Chr(&H8F), Chr(&H90), Chr(&H91), Chr(&H92), Chr(&H93), Chr(&H94), Chr(&H95), Chr(&H96), Chr(&H97), _
        Chr(&H98), Chr(&H99), Chr(&H9A), Chr(&H9B), Chr(&H9C), Chr(&H9D), Chr(&H9E), Chr(&H9F), Chr(&HA0), Chr(&HA1), _
        Chr(&HA2), Chr(&HA3), Chr(&HA4), Chr(&HA5), Chr(&HA6), Chr(&HA7), Chr(&HA8), Chr(&HA9), Chr(&HAA), Chr(&HAB), _
        Chr(&HAC), Chr(&HAD), Chr(&HAE), Chr(&HAF), Chr(&HB0), Chr(&HB1), Chr(&HB2), Chr(&HB3), Chr(&HB4), Chr(&HB5), _
        Chr(&HB6), Chr(&HB7), Chr(&HB8), Chr(&HB9), Chr(&HBA), Chr(&HBB), Chr(&HBC), Chr(&HBD), Chr(&HBE), Chr(&HBF), _
        Chr(&HC0), Chr(&HC1), Chr(&HC2), Chr(&HC3), Chr(&HC4), Chr(&HC5), Chr(&HC6), Chr(&HC7), Chr(&HC8), Chr(&HC9), _
        Chr(&HCA), Chr(&HCB), Chr(&HCC), Chr(&HCD), Chr(&HCE), Chr(&HCF), Chr(&HD0), Chr(&HD1), Chr(&HD2), Chr(&HD3), _
        Chr(&HD4), Chr(&HD5), Chr(&HD6), Chr(&HD7), Chr(&HD8), Chr(&HD9), Chr(&HDA), Chr(&HDB), Chr(&HDC), Chr(&HDD), _
        Chr(&HDE), Chr(&HDF), Chr(&HE0), Chr(&HE1), Chr(&HE2), Chr(&HE3), Chr(&HE4), Chr(&HE5), Chr(&HE6), Chr(&HE7), _
        Chr(&HE8), Chr(&HE9), Chr(&HEA), Chr(&HEB), Chr(&HEC), Chr(&HED), Chr(&HEE), Chr(&HEF), Chr(&HF0), Chr(&HF1), _
        Chr(&HF2), Chr(&HF3), Chr(&HF4), Chr(&HF5), Chr(&HF6), Chr(&HF7), Chr(&HF8), Chr(&HF9), Chr(&HFA), Chr(&HFB), _
        Chr(&HFC), Chr(&HFD), Chr(&HFE), Chr(&HFF)}

    ''' <summary>
    ''' Runs from Chr(&amp;H20) through Chr(&amp;HFF), so it has 224 entries and entry n holds Chr(n
    ''' + &amp;H20). Unlike escapechars it does not share rawchars' indices. Entries above &amp;H7F
    ''' come from Chr and therefore depend on the current ANSI code page.
    ''' </summary>
    Public printablechars As Char() = New Char() {Chr(&H20), Chr(&H21), Chr(&H22), Chr(&H23), Chr(&H24), Chr(&H25), Chr(&H26), Chr(&H27), Chr(&H28), Chr(&H29), _
        Chr(&H2A), Chr(&H2B), Chr(&H2C), Chr(&H2D), Chr(&H2E), Chr(&H2F), Chr(&H30), Chr(&H31), Chr(&H32), Chr(&H33), _
        Chr(&H34), Chr(&H35), Chr(&H36), Chr(&H37), Chr(&H38), Chr(&H39), Chr(&H3A), Chr(&H3B), Chr(&H3C), Chr(&H3D), _
        Chr(&H3E), Chr(&H3F), Chr(&H40), Chr(&H41), Chr(&H42), Chr(&H43), Chr(&H44), Chr(&H45), Chr(&H46), Chr(&H47), _
        Chr(&H48), Chr(&H49), Chr(&H4A), Chr(&H4B), Chr(&H4C), Chr(&H4D), Chr(&H4E), Chr(&H4F), Chr(&H50), Chr(&H51), _
        Chr(&H52), Chr(&H53), Chr(&H54), Chr(&H55), Chr(&H56), Chr(&H57), Chr(&H58), Chr(&H59), Chr(&H5A), Chr(&H5B), _
        Chr(&H5C), Chr(&H5D), Chr(&H5E), Chr(&H5F), Chr(&H60), Chr(&H61), Chr(&H62), Chr(&H63), Chr(&H64), Chr(&H65), _
        Chr(&H66), Chr(&H67), Chr(&H68), Chr(&H69), Chr(&H6A), Chr(&H6B), Chr(&H6C), Chr(&H6D), Chr(&H6E), Chr(&H6F), _
        Chr(&H70), Chr(&H71), Chr(&H72), Chr(&H73), Chr(&H74), Chr(&H75), Chr(&H76), Chr(&H77), Chr(&H78), Chr(&H79), _
        Chr(&H7A), Chr(&H7B), Chr(&H7C), Chr(&H7D), Chr(&H7E), Chr(&H7F), Chr(&H80), Chr(&H81), Chr(&H82), Chr(&H83), _
        Chr(&H84), Chr(&H85), Chr(&H86), Chr(&H87), Chr(&H88), Chr(&H89), Chr(&H8A), Chr(&H8B), Chr(&H8C), Chr(&H8D), _
        Chr(&H8E), Chr(&H8F), Chr(&H90), Chr(&H91), Chr(&H92), Chr(&H93), Chr(&H94), Chr(&H95), Chr(&H96), Chr(&H97), _
        Chr(&H98), Chr(&H99), Chr(&H9A), Chr(&H9B), Chr(&H9C), Chr(&H9D), Chr(&H9E), Chr(&H9F), Chr(&HA0), Chr(&HA1), _
        Chr(&HA2), Chr(&HA3), Chr(&HA4), Chr(&HA5), Chr(&HA6), Chr(&HA7), Chr(&HA8), Chr(&HA9), Chr(&HAA), Chr(&HAB), _
        Chr(&HAC), Chr(&HAD), Chr(&HAE), Chr(&HAF), Chr(&HB0), Chr(&HB1), Chr(&HB2), Chr(&HB3), Chr(&HB4), Chr(&HB5), _
        Chr(&HB6), Chr(&HB7), Chr(&HB8), Chr(&HB9), Chr(&HBA), Chr(&HBB), Chr(&HBC), Chr(&HBD), Chr(&HBE), Chr(&HBF), _
        Chr(&HC0), Chr(&HC1), Chr(&HC2), Chr(&HC3), Chr(&HC4), Chr(&HC5), Chr(&HC6), Chr(&HC7), Chr(&HC8), Chr(&HC9), _
        Chr(&HCA), Chr(&HCB), Chr(&HCC), Chr(&HCD), Chr(&HCE), Chr(&HCF), Chr(&HD0), Chr(&HD1), Chr(&HD2), Chr(&HD3), _
        Chr(&HD4), Chr(&HD5), Chr(&HD6), Chr(&HD7), Chr(&HD8), Chr(&HD9), Chr(&HDA), Chr(&HDB), Chr(&HDC), Chr(&HDD), _
        Chr(&HDE), Chr(&HDF), Chr(&HE0), Chr(&HE1), Chr(&HE2), Chr(&HE3), Chr(&HE4), Chr(&HE5), Chr(&HE6), Chr(&HE7), _
        Chr(&HE8), Chr(&HE9), Chr(&HEA), Chr(&HEB), Chr(&HEC), Chr(&HED), Chr(&HEE), Chr(&HEF), Chr(&HF0), Chr(&HF1), _
        Chr(&HF2), Chr(&HF3), Chr(&HF4), Chr(&HF5), Chr(&HF6), Chr(&HF7), Chr(&HF8), Chr(&HF9), Chr(&HFA), Chr(&HFB), _
        Chr(&HFC), Chr(&HFD), Chr(&HFE), Chr(&HFF)}

    ''' <summary>
    ''' escapechars has the same 256-entry layout as rawchars, entry n being Chr(n), with two
    ''' exceptions: index &amp;H27 holds Chr(&amp;HA6) and index &amp;H5B holds ChrW(&amp;H2216), a code Chr rejects on a
''' single-byte code page.
    ''' Mapping a string through this table changes only those two characters and leaves every other
    ''' code as it was. Keep the count at 256 so indices line up with rawchars.
    ''' </summary>
    Public escapechars As Char() = New Char() {Chr(&H0), Chr(&H1), Chr(&H2), Chr(&H3), Chr(&H4), Chr(&H5), Chr(&H6), Chr(&H7), Chr(&H8), Chr(&H9), _
        Chr(&HA), Chr(&HB), Chr(&HC), Chr(&HD), Chr(&HE), Chr(&HF), _
        Chr(&H10), Chr(&H11), Chr(&H12), Chr(&H13), Chr(&H14), Chr(&H15), Chr(&H16), Chr(&H17), Chr(&H18), Chr(&H19), _
        Chr(&H1A), Chr(&H1B), Chr(&H1C), Chr(&H1D), Chr(&H1E), Chr(&H1F), Chr(&H20), Chr(&H21), Chr(&H22), Chr(&H23), _
        Chr(&H24), Chr(&H25), Chr(&H26), Chr(&HA6), Chr(&H28), Chr(&H29), Chr(&H2A), Chr(&H2B), Chr(&H2C), Chr(&H2D), _
        Chr(&H2E), Chr(&H2F), Chr(&H30), Chr(&H31), Chr(&H32), Chr(&H33), Chr(&H34), Chr(&H35), Chr(&H36), Chr(&H37), _
        Chr(&H38), Chr(&H39), Chr(&H3A), Chr(&H3B), Chr(&H3C), Chr(&H3D), Chr(&H3E), Chr(&H3F), Chr(&H40), Chr(&H41), _
        Chr(&H42), Chr(&H43), Chr(&H44), Chr(&H45), Chr(&H46), Chr(&H47), Chr(&H48), Chr(&H49), Chr(&H4A), Chr(&H4B), _
        Chr(&H4C), Chr(&H4D), Chr(&H4E), Chr(&H4F), Chr(&H50), Chr(&H51), Chr(&H52), Chr(&H53), Chr(&H54), Chr(&H55), _
        Chr(&H56), Chr(&H57), Chr(&H58), Chr(&H59), Chr(&H5A), ChrW(&H2216), Chr(&H5C), Chr(&H5D), Chr(&H5E), Chr(&H5F), _
        Chr(&H60), Chr(&H61), Chr(&H62), Chr(&H63), Chr(&H64), Chr(&H65), Chr(&H66), Chr(&H67), Chr(&H68), Chr(&H69), _
        Chr(&H6A), Chr(&H6B), Chr(&H6C), Chr(&H6D), Chr(&H6E), Chr(&H6F), Chr(&H70), Chr(&H71), Chr(&H72), Chr(&H73), _
        Chr(&H74), Chr(&H75), Chr(&H76), Chr(&H77), Chr(&H78), Chr(&H79), Chr(&H7A), Chr(&H7B), Chr(&H7C), Chr(&H7D), _
        Chr(&H7E), Chr(&H7F), Chr(&H80), Chr(&H81), Chr(&H82), Chr(&H83), Chr(&H84), Chr(&H85), Chr(&H86), Chr(&H87), _
        Chr(&H88), Chr(&H89), Chr(&H8A), Chr(&H8B), Chr(&H8C), Chr(&H8D), Chr(&H8E), Chr(&H8F), Chr(&H90), Chr(&H91), _
        Chr(&H92), Chr(&H93), Chr(&H94), Chr(&H95), Chr(&H96), Chr(&H97), Chr(&H98), Chr(&H99), Chr(&H9A), Chr(&H9B), _
        Chr(&H9C), Chr(&H9D), Chr(&H9E), Chr(&H9F), Chr(&HA0), Chr(&HA1), Chr(&HA2), Chr(&HA3), Chr(&HA4), Chr(&HA5), _
        Chr(&HA6), Chr(&HA7), Chr(&HA8), Chr(&HA9), Chr(&HAA), Chr(&HAB), Chr(&HAC), Chr(&HAD), Chr(&HAE), Chr(&HAF), _
        Chr(&HB0), Chr(&HB1), Chr(&HB2), Chr(&HB3), Chr(&HB4), Chr(&HB5), Chr(&HB6), Chr(&HB7), Chr(&HB8), Chr(&HB9), _
        Chr(&HBA), Chr(&HBB), Chr(&HBC), Chr(&HBD), Chr(&HBE), Chr(&HBF), Chr(&HC0), Chr(&HC1), Chr(&HC2), Chr(&HC3), _
        Chr(&HC4), Chr(&HC5), Chr(&HC6), Chr(&HC7), Chr(&HC8), Chr(&HC9), Chr(&HCA), Chr(&HCB), Chr(&HCC), Chr(&HCD), _
        Chr(&HCE), Chr(&HCF), Chr(&HD0), Chr(&HD1), Chr(&HD2), Chr(&HD3), Chr(&HD4), Chr(&HD5), Chr(&HD6), Chr(&HD7), _
        Chr(&HD8), Chr(&HD9), Chr(&HDA), Chr(&HDB), Chr(&HDC), Chr(&HDD), Chr(&HDE), Chr(&HDF), Chr(&HE0), Chr(&HE1), _
        Chr(&HE2), Chr(&HE3), Chr(&HE4), Chr(&HE5), Chr(&HE6), Chr(&HE7), Chr(&HE8), Chr(&HE9), Chr(&HEA), Chr(&HEB), _
        Chr(&HEC), Chr(&HED), Chr(&HEE), Chr(&HEF), Chr(&HF0), Chr(&HF1), Chr(&HF2), Chr(&HF3), Chr(&HF4), Chr(&HF5), _
        Chr(&HF6), Chr(&HF7), Chr(&HF8), Chr(&HF9), Chr(&HFA), Chr(&HFB), Chr(&HFC), Chr(&HFD), Chr(&HFE), Chr(&HFF)}


    ''' <summary>
    ''' Each entry point is bound by an explicit Alias, and with no Auto the strings use Declare's
    ''' default ANSI marshaling. The calls that take struct_tm ByRef can fill the caller's variable,
    ''' while fwrite_tm takes it ByVal, so callee changes never reach the caller.
    ''' </summary>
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
    ''' <summary>
    ''' s and n are the output buffer and its size; ctime_vb passes a 4096-character NUL string.
    ''' </summary>
    Declare Function ctime_libc Lib "libc" Alias "ctime_libc" (ByVal t As Integer, ByVal s As String, ByVal n As Integer) As Integer
    Declare Function floor_libc Lib "libc" Alias "floor_libc" (ByVal d As Double) As Integer
    Declare Function strftime_libc Lib "libc" Alias "strftime_libc" (ByVal dest As String, ByVal n As Integer, ByVal fmt As String, ByRef tm As struct_tm) As Integer

    ''' <summary>
    ''' Auto lets the runtime pick the ANSI or Unicode kernel32 export, and the Alias names the base
    ''' function without its A or W suffix.
    ''' </summary>
    Declare Auto Function GetSystemDirectory Lib "kernel32.dll" Alias "GetSystemDirectory" (ByVal lpBuffer As String, ByVal uSize As Integer) As Integer
    ''' <summary>
    ''' Copies the value of lpKeyName in section lpAppName of lpFileName into lpReturnedString, or
    ''' lpDefault when the key is missing, writing at most nSize characters including the
    ''' terminator.
    ''' </summary>
    Declare Auto Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileString" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Declare Auto Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileString" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Converts human calendar values to C struct tm conventions: months become 0-based and years
    ''' count from 1900. For example, mon = 12 gives tm_mon = 11, and a year of 1900 + k gives
    ''' tm_year = k. The other fields are copied with no range check.
    ''' </summary>
    Sub tm_pack(ByRef tm As struct_tm, ByVal sec As Integer, ByVal min As Integer, ByVal hour As Integer, ByVal mday As Integer, ByVal mon As Integer, ByVal year As Integer)
        tm.tm_sec = sec
        tm.tm_min = min
        tm.tm_hour = hour
        tm.tm_mday = mday
        tm.tm_mon = mon - 1
        tm.tm_year = year - 1900
        ' Standard C mktime ignores tm_wday and tm_yday on input and recomputes them, so zero is a
        ' neutral filler.
        tm.tm_wday = 0
        tm.tm_yday = 0
        ' In struct tm, -1 means daylight saving is unknown, so a standard mktime works it out
        ' from the local rules.
        tm.tm_isdst = -1
    End Sub

    ''' <summary>
    ''' Cuts s in place at its first NUL, keeping only the text that native code wrote before its
    ''' terminator. For "ab" &amp; vbNullChar &amp; "cd", InStr gives 3 and Left keeps 2 characters,
    ''' "ab". A string with no NUL, including an empty one, is left unchanged.
    ''' </summary>
    Sub ctrim(ByRef s As String)
        Dim i As Long
        i = InStr(s, vbNullChar)
        If i > 0 Then
            ' A NUL at position 1 gives Left(s, 0), an empty string.
            s = Left(s, i - 1)
        End If
    End Sub

    ''' <summary>
    ''' Returns the text ctime_libc writes for t, cut at the first NUL. t is narrowed from Long to
    ''' Integer for the call, so a value outside Integer range raises OverflowException before the
    ''' native call runs.
    ''' </summary>
    Function ctime_vb(ByVal t As Long) As String

        Dim s As String = StrDup(4096, vbNullChar)
        ctime_libc(t, s, Len(s))
        ctrim(s)
        ctime_vb = s

    End Function
    ''' <summary>
    ''' Formats t with fmt: gmtime_libc fills tm, and strftime_libc writes the text into s.
    ''' gmtime_libc takes an Integer, so the implicit conversion rounds half to even: 10.4 and 10.5
    ''' become 10, and 11.5 becomes 12. Values beyond Integer range throw OverflowException.
    ''' </summary>
    Function strftime_t(ByVal fmt As String, ByVal t As Double) As String

        Dim s As String = StrDup(4096, vbNullChar)
        Dim tm As struct_tm
        gmtime_libc(t, tm)
        ' Neither return value is checked. Because s starts as all NULs, a call that writes
        ' nothing yields an empty string.
        strftime_libc(s, s.Length, fmt, tm)
        ctrim(s)
        strftime_t = s

    End Function

    ''' <summary>
    ''' Returns the Windows system directory that GetSystemDirectory writes into a 4096-character
    ''' buffer, cut at the first NUL. The API's return value, which holds the length or the required
    ''' size, is not examined.
    ''' </summary>
    Function GetSysDir() As String

        Dim s As String
        s = StrDup(4096, vbNullChar)
        GetSystemDirectory(s, Len(s))
        ctrim(s)
        GetSysDir = s

    End Function

    ''' <summary>
    ''' Reads key from section of the ini file, returning defaultval when the key is missing. The
    ''' 4096-character buffer caps the value, and under the Win32 API a longer value comes back
    ''' truncated to 4095 characters. An ini name without a path is looked up in the Windows
    ''' directory.
    ''' </summary>
    Function GetIni(ByVal section As String, ByVal key As String, ByVal defaultval As String, ByVal ini As String) As String
        Dim s As String
        s = StrDup(4096, vbNullChar)
        GetPrivateProfileString(section, key, defaultval, s, s.Length, ini)
        ctrim(s)
        GetIni = s
    End Function

End Module
