''' <summary>
''' Mutable latitude and longitude pair stored as Doubles, with no range check on either value.
''' </summary>
Public Class Coordinate
    Dim m_dLatitude As Double
    Dim m_dLongitude As Double

    ''' <summary>
    ''' Both arguments default to 0, so New() gives the point (0, 0).
    ''' </summary>
    Public Sub New(Optional ByRef dLatitude As Double = 0, Optional ByRef dLongitude As Double = 0)
        m_dLatitude = dLatitude
        m_dLongitude = dLongitude
    End Sub

    Public Function Latitude() As Double
        Return m_dLatitude
    End Function

    Public Function Longitude() As Double
        Return m_dLongitude
    End Function

    Public Sub SetLatitude(ByVal dLatitude As Double)
        m_dLatitude = dLatitude
    End Sub

    Public Sub SetLongitude(ByVal dLongitude As Double)
        m_dLongitude = dLongitude
    End Sub

End Class
