' Orders ListViewItem objects by the text of subitem m_col, comparing them as numbers when both
' texts parse and as strings otherwise. m_asc chooses the direction. It implements the non-generic
' IComparer, so any argument that isn't a ListViewItem makes DirectCast throw.
Imports System.Text.RegularExpressions

Public Class compare_cols
    Implements IComparer

    ' Compare this column.
    Public m_col As Long
    Public m_asc As Boolean
    Private re_number As New Regex("^-?[.0-9]+$")

    Public Sub New(ByVal col As Long, ByVal asc As Boolean)
        m_col = col
        m_asc = asc
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
        Implements IComparer.Compare

        ' Get the items.
        Dim item_x As ListViewItem = DirectCast(x, ListViewItem)
        Dim item_y As ListViewItem = DirectCast(y, ListViewItem)

        ' Get the values for this column.
        Dim string_x As String = item_x.SubItems(CInt(m_col)).Text
        Dim string_y As String = item_y.SubItems(CInt(m_col)).Text

        Dim result As Long

        ' Compare the values (numerically if possible).
        Try
            result = Math.Sign(Convert.ToDouble(string_x) - _
                Convert.ToDouble(string_y))
        Catch
            result = string_x.CompareTo(string_y)
        End Try

        ' Reverse for descending.
        If (m_asc) Then
            Return result
        Else
            ' Negating flips the order. Sign yields only -1, 0 or 1, while CompareTo may return
            ' other magnitudes, which IComparer allows.
            Return -result
        End If
    End Function
End Class
