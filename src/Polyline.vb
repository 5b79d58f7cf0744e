''' <summary>
''' Collects latitude/longitude points and turns them into the encoded polyline text format: a
''' string of delta-encoded points plus a parallel string holding one zoom level per emitted point.
''' Encode emits every point that moves and assigns levels by a fixed counting pattern. DPEncode
''' instead simplifies the line with an iterative Douglas-Peucker pass that stores each kept point's
''' deviation, then DPEncodePoints and DPEncodeLevels walk the same kept points in the same order.
''' Both paths build on EncodeSignedNumber and EncodeNumber, and the getters return whatever the
''' last encode produced, so an encode must follow the last AddCoordinate.
''' </summary>
Public Class PolyLine
    Private m_nColour As Integer
    Private m_nWeight As Integer
    Private m_dOpacity As Double
    Private m_coords() As Coordinate
    Private m_nCoords As Integer
    Private m_sEncodedPoints As String
    Private m_sEncodedLevels As String
    Private m_nLevels As Integer

    Public Sub New(Optional ByVal nColour As Integer = &HFF, Optional ByVal nWeight As Integer = 3, Optional ByVal dOpacity As Double = 0.9)
        m_nColour = nColour
        m_nWeight = nWeight
        m_dOpacity = dOpacity
        ReDim m_coords(0)
        m_nCoords = 0
        m_sEncodedPoints = ""
        m_sEncodedLevels = ""
        m_nLevels = 0
    End Sub

    Public Sub AddCoordinate(ByVal dLatitude As Double, ByVal dLongitude As Double)
        ' m_nCoords counts the filled slots; the constructor leaves one empty slot, which the
        ' first add reuses before the array grows by one per call.
        ReDim Preserve m_coords(m_nCoords)
        m_coords(m_nCoords) = New Coordinate(dLatitude, dLongitude)
        m_nCoords += 1
    End Sub

    Public Function GetEncodedPoints() As String
        Return m_sEncodedPoints
    End Function

    Public Function GetEncodedLevels() As String
        Return m_sEncodedLevels
    End Function

    Public Function GetColour() As String
        ' The default colour &HFF gives "#0000FF".
        Return "#" & Hex(m_nColour).PadLeft(6, "0"c)
    End Function

    Public Function GetNumLevels() As Integer
        Return m_nLevels
    End Function

    ''' <summary>
    ''' Each 5-bit chunk, low bits first, gets bit 0x20 set while more chunks follow, and then 63 is
    ''' added to make it printable. For example, 100 gives chunk 4 -&gt; 36 + 63 = 'c', then 3 + 63
    ''' = 'B', so "cB".
    ''' </summary>
    Public Function EncodeNumber(ByVal nValue As Long) As String
        EncodeNumber = ""
        Do While nValue >= &H20
            EncodeNumber &= Convert.ToChar((&H20 Or (nValue And &H1F)) + 63)
            nValue = nValue \ 32
        Loop
        EncodeNumber &= Convert.ToChar(nValue + 63)
    End Function

    Public Function EncodeSignedNumber(ByVal nValue As Long) As String
        ' Doubling frees bit 0 to mark the sign, and Not on negatives keeps the result
        ' non-negative: 5 -> 10 -> 'I', while -5 -> -10 -> 9 -> 'H'.
        Dim nTemp As Long = nValue * 2
        If nValue < 0 Then nTemp = Not nTemp
        Return EncodeNumber(nTemp)
    End Function

    Public Sub Encode()
        Dim i As Integer, dy As Long, dz As Long, y As Long, z As Long, nZrow As Long
        Dim sEncodedPoints As String, nEncodedPoint As String, nZoomLevel As Integer, nIgnoredPoints As Integer
        i = 0
        nZoomLevel = 0
        m_sEncodedLevels = ""
        m_sEncodedLevels = ""
        y = 0
        z = 0
        nZrow = 0
        sEncodedPoints = ""
        nZoomLevel = 0
        nIgnoredPoints = 0

        For i = 0 To m_nCoords - 1
            ' Coordinates become whole numbers of 1e-5 degrees, and each point is stored as its
            ' difference from the previous one; nZrow and z hold the previous latitude and
            ' longitude.
            y = m_coords(i).Latitude() * 100000
            dy = y - nZrow
            nZrow = y
            y = m_coords(i).Longitude() * 100000
            dz = y - z
            z = y

            ' A point is skipped only when both deltas are zero, so it repeats the previous point
            ' and the running previous values still match what was emitted. The last point is
            ' always kept.
            If dy <> 0 Or dz <> 0 Or i = (m_nCoords - 1) Then
                nEncodedPoint = EncodeSignedNumber(dy) & EncodeSignedNumber(dz)
                sEncodedPoints &= nEncodedPoint
                ' nIgnoredPoints counts emitted points. Emitted index 0, the last point and every
                ' 120th get 17; 60 gives 14, 30 gives 10, 15 gives 7, 5 gives 4 and 3 gives 0.
                If i = 0 OrElse i = m_nCoords - 1 OrElse nIgnoredPoints Mod 120 = 0 Then
                    nZoomLevel = 17
                ElseIf nIgnoredPoints Mod 60 = 0 Then
                    nZoomLevel = 14
                ElseIf nIgnoredPoints Mod 30 = 0 Then
                    nZoomLevel = 10
                ElseIf nIgnoredPoints Mod 15 = 0 Then
                    nZoomLevel = 7
                ElseIf nIgnoredPoints Mod 5 = 0 Then
                    nZoomLevel = 4
                Else
                    nZoomLevel = 0
                End If
                m_sEncodedLevels &= EncodeNumber(nZoomLevel)
                nIgnoredPoints += 1
            End If
        Next
        m_sEncodedPoints = sEncodedPoints
        ' The levels assigned above run from 0 to 17, hence 18.
        m_nLevels = 18
    End Sub

    Public Sub DPEncode(Optional ByVal nNumLevels As Integer = 18, Optional ByVal nZoomFactor As Integer = 2, Optional ByVal dVerySmall As Double = 0.00001, Optional ByVal bForceEndpoints As Boolean = True)
        Dim nMaxLoc As Integer, segment_stack As Stack, work() As Integer, i As Integer, dMaxDist As Double, dMaxOverall As Double
        Dim dUseLev() As Double, zoomLevelBreaks() As Double, fLen As Double, p0 As Coordinate, p1 As Coordinate, d As Double
        ' With fewer than two points, nothing is encoded and the old strings remain.
        If m_nCoords >= 2 Then
            i = 0
            dMaxOverall = 0
            ReDim dUseLev(m_nCoords - 1)

            ' The breaks shrink by nZoomFactor per level: with the defaults, breaks(0) = 0.00001 *
            ' 2^17 = 1.31072 and breaks(17) = 0.00001.
            ReDim zoomLevelBreaks(nNumLevels - 1)
            For i = 0 To nNumLevels - 1
                zoomLevelBreaks(i) = dVerySmall * (nZoomFactor ^ (nNumLevels - i - 1))
            Next

            segment_stack = New Stack
            ' A stack of [first, last] index pairs takes the place of recursion. Each popped span
            ' is split at its farthest interior point when that point deviates by more than
            ' dVerySmall, and the deviation is kept in dUseLev, so points left at 0 are dropped
            ' later.
            segment_stack.Push(New Integer() {0, m_nCoords - 1})
            Do While segment_stack.Count > 0
                work = CType(segment_stack.Pop(), Integer())
                dMaxDist = 0
                p0 = m_coords(work(0))
                p1 = m_coords(work(1))
                fLen = ((p1.Latitude - p0.Latitude) ^ 2) + ((p1.Longitude - p0.Longitude) ^ 2)
                For i = work(0) + 1 To work(1) - 1
                    d = DPDistance(m_coords(i), p0, p1, fLen)
                    If d > dMaxDist Then
                        dMaxDist = d
                        nMaxLoc = i
                        ' dMaxOverall sets the endpoint levels only when bForceEndpoints is False.
                        If dMaxDist > dMaxOverall Then dMaxOverall = dMaxDist
                    End If
                Next i
                If dMaxDist > dVerySmall Then
                    dUseLev(nMaxLoc) = dMaxDist
                    segment_stack.Push(New Integer() {work(0), nMaxLoc})
                    segment_stack.Push(New Integer() {nMaxLoc, work(1)})
                End If
            Loop
            DPEncodePoints(dUseLev)
            DPEncodeLevels(dUseLev, dMaxOverall, bForceEndpoints, nNumLevels, dVerySmall, zoomLevelBreaks)
        End If
    End Sub

    ''' <summary>
    ''' Returns the distance from p0 to segment p1-p2 in raw degree units, where dLen is the squared
    ''' segment length and the projection factor is clamped to the segment ends. For example, p1
    ''' (0,0), p2 (0,2) and p0 (1,1) give dLen 4, factor 0.5 and distance 1.
    ''' </summary>
    Public Function DPDistance(ByRef p0 As Coordinate, ByRef p1 As Coordinate, ByRef p2 As Coordinate, ByVal dLen As Double) As Double
        DPDistance = 0
        ' For a zero-length segment dLen is 0 and cannot be divided by, so the distance to that
        ' single point is used instead.
        If p1.Latitude = p2.Latitude And p1.Longitude = p2.Longitude Then
            DPDistance = ((p2.Latitude - p0.Latitude) ^ 2 + (p2.Longitude - p0.Longitude) ^ 2) ^ 0.5
        Else
            Dim dProjFactor As Double
            dProjFactor = 0.0
            dProjFactor = ((p0.Latitude - p1.Latitude) * (p2.Latitude - p1.Latitude) + (p0.Longitude - p1.Longitude) * (p2.Longitude - p1.Longitude)) / dLen

            If dProjFactor <= 0 Then
                DPDistance = ((p0.Latitude - p1.Latitude) ^ 2 + (p0.Longitude - p1.Longitude) ^ 2) ^ 0.5
            ElseIf dProjFactor >= 1 Then
                DPDistance = ((p0.Latitude - p2.Latitude) ^ 2 + (p0.Longitude - p2.Longitude) ^ 2) ^ 0.5
            Else
                DPDistance = ((p0.Latitude - p1.Latitude - dProjFactor * (p2.Latitude - p1.Latitude)) ^ 2 + _
                (p0.Longitude - p1.Longitude - dProjFactor * (p2.Longitude - p1.Longitude)) ^ 2) ^ 0.5
            End If
        End If
    End Function

    Public Sub DPEncodePoints(ByRef distances() As Double)
        Dim nLastRow As Integer, dy As Long, dz As Long, y As Long, z As Long, nTemp As Long
        Dim sOutput As String, i As Integer

        nLastRow = m_nCoords - 1
        y = 0
        z = 0
        nTemp = 0
        sOutput = ""
        m_sEncodedPoints = ""
        For i = 0 To nLastRow
            ' y and z change only here, so each delta is taken from the previous emitted point.
            ' The kept set (both endpoints and nonzero distances) must match DPEncodeLevels so
            ' that each point gets exactly one level.
            If (i = 0) Or (i = (nLastRow)) Or (distances(i) <> 0) Then
                nTemp = m_coords(i).Latitude() * 100000
                dy = nTemp - y
                y = nTemp
                nTemp = m_coords(i).Longitude() * 100000
                dz = nTemp - z
                z = nTemp
                sOutput &= EncodeSignedNumber(dy) & EncodeSignedNumber(dz)
            End If
        Next
        m_sEncodedPoints = sOutput
    End Sub

    Public Sub DPEncodeLevels(ByRef distances() As Double, ByVal dMaxDist As Double, ByVal bForceEndpoints As Boolean, ByVal nNumLevels As Integer, ByVal dVerySmall As Double, ByRef zoomLevelBreaks() As Double)
        Dim nLastRow As Integer, i As Integer
        nLastRow = m_nCoords - 1
        m_sEncodedLevels = ""
        m_nLevels = nNumLevels
        ' Forced endpoints get the top level, nNumLevels - 1 (17 by default); otherwise they take
        ' the level of the largest deviation found.
        If bForceEndpoints Then
            m_sEncodedLevels &= EncodeNumber(nNumLevels - 1)
        Else
            m_sEncodedLevels &= EncodeNumber(nNumLevels - DPComputeLevel(dMaxDist, dVerySmall, zoomLevelBreaks) - 1)
        End If
        For i = 1 To nLastRow - 1
            If distances(i) <> 0 Then
                ' With the default breaks, a distance of 0.01 is below breaks(0) through breaks(7)
                ' = 0.01024 and stops at breaks(8) = 0.00512. DPComputeLevel then returns 8, and
                ' the level is 18 - 8 - 1 = 9.
                m_sEncodedLevels &= EncodeNumber(nNumLevels - DPComputeLevel(distances(i), dVerySmall, zoomLevelBreaks) - 1)
            End If
        Next
        If bForceEndpoints Then
            m_sEncodedLevels &= EncodeNumber(nNumLevels - 1)
        Else
            m_sEncodedLevels &= EncodeNumber(nNumLevels - DPComputeLevel(dMaxDist, dVerySmall, zoomLevelBreaks) - 1)
        End If
    End Sub

    Public Function DPComputeLevel(ByVal dDistance As Double, ByVal dVerySmall As Double, ByRef zoomLevelBreaks() As Double) As Integer
        Dim i As Integer = 0
        ' The loop ends at the last break at the latest, because that break equals dVerySmall and
        ' the distance exceeds it; distances at or below dVerySmall return 0.
        If dDistance > dVerySmall Then
            While dDistance < zoomLevelBreaks(i)
                i += 1
            End While
        End If
        Return i
    End Function
End Class
