' Binds a native SQLite wrapper DLL and builds two managed helpers on it. ags_sqlite_open returns
' an Integer handle, which is 0 when no database was opened. ags_sqlite_get_table takes that
' handle and runs sql through sqlite_get_table. It copies each cell into a String(,) through
' ags_sqlite_get_result_buf and ctrim, then frees the native result with sqlite_free_table.
' Failures from opening and querying come back in the ByRef errstr.
Imports System.Runtime.InteropServices

Module ags_sqlite

    Public Declare Function sqlite_open Lib "ags_sqlite.dll" (ByVal filename As String, ByVal mode As Integer, <MarshalAs(UnmanagedType.LPStr)> ByRef errstr As String) As Integer
    Public Declare Sub sqlite_close Lib "ags_sqlite.dll" (ByVal DB_Handle As Integer)
    Public Declare Function sqlite_last_insert_rowid Lib "ags_sqlite.dll" (ByVal DB_Handle As Integer) As Integer
    Public Declare Function sqlite_changes Lib "ags_sqlite.dll" (ByVal DB_Handle As Integer) As Integer
    Public Declare Function sqlite_libversion Lib "ags_sqlite.dll" () As String
    Public Declare Function sqlite_libencoding Lib "ags_sqlite.dll" () As String
    Public Declare Function ags_sqlite_libversion Lib "ags_sqlite.dll" () As String
    Public Declare Function ags_sqlite_get_table2 Lib "ags_sqlite.dll" (ByVal DB_Handle As Integer, ByVal SQLString As String, ByRef errstr As String, ByRef tbl As VariantType(,)) As Integer
    Public Declare Function ags_sqlite_get_table3 Lib "ags_sqlite.dll" (ByVal DB_Handle As Integer, ByVal sql As String) As Integer
    Public Declare Function sqlite_get_table Lib "ags_sqlite.dll" (ByVal DB_Handle As Integer, ByVal SQLString As String, ByRef results As Integer, ByRef rows As Integer, ByRef cols As Integer, <MarshalAs(UnmanagedType.LPStr)> ByRef errstr As String) As Integer
    Public Declare Function sqlite_free_table Lib "ags_sqlite.dll" (ByVal results As Integer) As Integer
    Public Declare Function ags_sqlite_get_result_buf Lib "ags_sqlite.dll" (ByVal results As Integer, ByVal row As Integer, ByVal col As Integer, ByVal nrows As Integer, ByVal ncols As Integer, ByVal buf As String, ByVal len As Integer) As Integer

    ''' <summary>
    ''' An empty filename or a file that doesn't exist skips the native call, returning 0 with
    ''' errstr untouched, so this never creates a new database file. An exception from the DLL call
    ''' also leaves 0, with its message in errstr.
    ''' </summary>
    Public Function ags_sqlite_open(ByVal filename As String, ByVal mode As Integer, ByRef errstr As String) As Integer
        Dim dbh As Integer = 0

        If "" <> filename AndAlso System.IO.File.Exists(filename) Then
            Try
                dbh = sqlite_open(filename, mode, errstr)
            Catch e As Exception
                errstr = e.Message
            End Try
        End If

        Return dbh
    End Function

    Public Function ags_sqlite_get_table(ByVal dbh As Integer, ByVal sql As String, ByRef errstr As String) As String(,)
        Dim results As Integer
        Dim rows As Integer
        Dim cols As Integer
        Dim col As Integer
        Dim ret As Long
        Dim row As Integer
        Dim buf As String

        If dbh = 0 Then
            Return Nothing
        End If

        Try
            ret = sqlite_get_table(dbh, sql, results, rows, cols, errstr)
        Catch e As Exception
            errstr = e.Message
        End Try

        ' A Nothing errstr becomes "" so that the Length test below can't throw.
        If errstr Is Nothing Then
            errstr = ""
        End If

        If errstr.Length > 0 Then
            Return Nothing
        End If

        ' The table is rows + 1 by cols, with row indices 0 to rows. A result of 2 rows and 3
        ' columns gives a 3 by 3 array. With cols = 0 the second dimension is empty and the inner
        ' loop never runs.
        Dim tbl(rows, cols - 1) As String

        For row = 0 To rows
            For col = 0 To cols - 1
                buf = New String(Chr(0), 4096)
                ags_sqlite_get_result_buf(results, row, col, rows, cols, buf, Len(buf))
                ' Each cell is read into a fresh 4096-character NUL buffer and cut at its first
                ' NUL.
                ctrim(buf)
                tbl(row, col) = buf
            Next
        Next

        ' Freeing happens only after every cell has been copied into managed strings, so tbl does
        ' not depend on the native result.
        ret = sqlite_free_table(results)

        Return tbl
    End Function

End Module
