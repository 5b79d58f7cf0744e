''' <summary>
''' Keeps a list of up to ten recently used file paths for the current user, read from and written
''' back to a registry key under HKEY_CURRENT_USER, and turns that list into menu entries. SetKey
''' must run first, because it sizes the list to ten slots and fills it from the key. After that,
''' AddPath moves a path to the front and Save writes the non-empty slots back as values named by
''' their index. MakeSubMenu rebuilds a menu from the list with MRUMenuItem entries, each holding
''' its path so a click handler can read it from the sender.
''' </summary>
Public Class MRUMenuItem
Inherits MenuItem
    Public m_filepath As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal filepath As String, ByVal onclick As EventHandler)
        MyBase.New(filepath, onclick)
        m_filepath = filepath
    End Sub
End Class

Public Class MRU
    Protected m_path_list() As String
    Protected m_regkey As String

    Public Sub SetKey(ByVal regkey As String)
        Try
            m_regkey = regkey
            ReDim m_path_list(9)
            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(m_regkey)
            If Not key Is Nothing Then
                Dim valuenames() As String
                Dim valuecnt As Integer
                Dim valuename As String
                valuecnt = 0
                valuenames = key.GetValueNames()
                ' The values are named by their slot, "0" to "9", so a sort puts the newest first.
                Array.Sort(valuenames)
                For Each valuename In valuenames
                    ' Only the first ten registry values are loaded.
                    If valuecnt > UBound(m_path_list) Then Exit For
                    m_path_list(valuecnt) = key.GetValue(valuename)
                    valuecnt += 1
                Next
                key.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Save()
        Try
            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(m_regkey)
            Dim i As Integer
            For i = 0 To UBound(m_path_list)
                If Not m_path_list(i) = "" Then key.SetValue(i, m_path_list(i))
            Next
            key.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The first loop stops at the path's existing slot, at the first empty slot, or at index 9,
    ''' and the shift then overwrites that slot. For example, [a, b, c] with AddPath(b) stops at 1,
    ''' copies a down and gives [b, a, c], so b is not duplicated.
    ''' </summary>
    Public Sub AddPath(ByVal filepath As String)
        Dim i As Integer
        For i = 0 To UBound(m_path_list) - 1
            If filepath = m_path_list(i) Or m_path_list(i) = "" Then Exit For
        Next
        For i = i To 1 Step -1
            m_path_list(i) = m_path_list(i - 1)
        Next
        m_path_list(0) = filepath
    End Sub

    Public Sub MakeSubMenu(ByVal m As Menu.MenuItemCollection, ByVal onclick As EventHandler)
        Try
            Dim i As Integer
            m.Clear()
            Dim mru_item As MRUMenuItem
            For i = 0 To UBound(m_path_list)
                If m_path_list(i) = "" Then Exit For
                mru_item = New MRUMenuItem(m_path_list(i), onclick)
                m.Add(mru_item)
            Next
            ' i is 0 only when the first slot was empty, so an empty list still shows one disabled
            ' placeholder entry.
            If i = 0 Then
                Dim item As MenuItem
                item = m.Add("(No entries)")
                item.Enabled = False
            End If
        Catch ex As Exception
            MsgBox("Error in MakeSubMenu: " & ex.Message & "Stack: " & ex.StackTrace, MsgBoxStyle.Critical, "MakeSubMenu")
        End Try
    End Sub


End Class
