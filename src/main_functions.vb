''' <summary>
''' Deletes a file at a path, silently ignoring any failure.
''' </summary>
Module main_functions

  ' File Stuff

  Public Sub kill_catch(ByVal p As String)

    Try
      IO.File.Delete(p)
    Catch ex As Exception
    End Try

  End Sub

End Module
