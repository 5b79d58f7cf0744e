''' <summary>
''' Plain data holder: busid, a clips Collection, and Long fields y0 and y1.
''' </summary>
Public Class BusVideos
    Public busid As String
    Public clips As New Collection
    Public y0 As Long
    Public y1 As Long
End Class
