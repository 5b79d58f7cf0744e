''' <summary>
''' Builds and checks the GPS views of a recording opened in the main form. Map tests read the page
''' the GPS form last generated, straight from its private stream. Routes are checked by decoding
''' each clip's encoded polyline back into degrees and comparing within 1e-5 degree. Other tests
''' check sensor markers taken from raw GGA fixes written into a clip's database before the
''' recording is opened, and the vehicle locator and route captions that a second main form reads
''' back.
''' </summary>
Public Class GpsTests

    Private Shared Function Page(ByVal f As main_form) As String
        Dim gps As form_gps = Field(f, "m_form_gps")
        Return Text.Encoding.UTF8.GetString(CType(Field(gps, "m_page"), MemoryStream).ToArray())
    End Function

    ''' <summary>Decodes an encoded polyline (five-bit chunks, +63, zig-zag sign, 1e5 degrees).</summary>
    Private Shared Function Decode(ByVal encoded As String) As List(Of Double())
        ' lat and lon carry the running sums, because each point is stored as a delta from the
        ' previous one.
        Dim points As New List(Of Double()), i = 0, lat = 0L, lon = 0L
        While i < encoded.Length
            Dim deltas(1) As Long
            For k = 0 To 1
                Dim shift = 0, result = 0L, b As Integer
                Do
                    ' Every character holds five bits plus 63. A value of 0x20 or more flags that
                    ' another chunk follows.
                    b = AscW(encoded(i)) - 63 : i += 1
                    result = result Or (CLng(b And &H1F) << shift)
                    shift += 5
                Loop While b >= &H20
                ' The low bit carries the sign. For example, result 3 has it set, so Not (3 >> 1)
                ' gives -2, while result 4 gives 2.
                deltas(k) = If((result And 1) <> 0, Not (result >> 1), result >> 1)
            Next
            lat += deltas(0) : lon += deltas(1)
            ' Sums are in units of 1e-5 degree, so 4927833 becomes 49.27833.
            points.Add({lat / 100000.0, lon / 100000.0})
        End While
        Return points
    End Function

    <Fact>
    Public Sub ShowMapBuildsTheMapPageOnTheRecordingsGpsAndHideMapHidesIt()
        Using fixture As New RecordingFixture()
            Dim f = fixture.f
            f.menu_view_gps_mapping_show.PerformClick()
            Dim gps As form_gps = Field(f, "m_form_gps")
            Assert.True(gps.Visible)
            Assert.True(gps.IsMap())
            ' Fixture bounds in degrees and minutes: 49°17.3' N and 49°16.7' S, at 123°7.3' W. The
            ' map is centred on the midpoint of the two latitudes.
            Dim north = 49 + 17.3 / 60, south = 49 + 16.7 / 60, west = -(123 + 7.3 / 60)
            Assert.Contains("center: new google.maps.LatLng(" & ((north + south) / 2) & ", " & west & "),", Page(f))
            Assert.Contains("zoom: 11,", Page(f))

            ' Each clip with GPS rows has its route, encoded for the page.
            Dim bus12 = VideoClipOf(f, "bus12")
            Dim route As PolyLine = bus12.m_polyLines(1)
            Dim points = Decode(route.GetEncodedPoints())
            ' The route must start at the south point and end at the north point. The comparer
            ' allows for the 1e-5 rounding of the encoding.
            Assert.Equal({south, west}, points.First(), New RoundedComparer())
            Assert.Equal({north, west}, points.Last(), New RoundedComparer())
            For Each b As BusVideos In Field(f, "bus_clips")
                For Each c As VideoClip In b.clips
                    For Each p As PolyLine In c.m_polyLines
                        Assert.Matches("^#[0-9A-F]{6}$", p.GetColour())
                    Next
                Next
            Next

            ' Under a culture that writes a decimal comma the page still takes a decimal point.
            Dim culture = Threading.Thread.CurrentThread.CurrentCulture
            ' A German culture would write 49.28 as "49,28", which would break the page's script,
            ' so the map is regenerated under it.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Try
                gps.GenerateHTMLMap("GPS Map", (north + south) / 2, west, 11)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Assert.Contains("center: new google.maps.LatLng(" & ((north + south) / 2) & ", " & west & "),", Page(f))

            ' OnPopup is protected, so it is raised through reflection. After it, the test expects
            ' the caption to read Hide Map.
            GetType(MenuItem).GetMethod("OnPopup", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f.menu_view_gps_mapping, {EventArgs.Empty})
            Assert.Equal("Hide Map", f.menu_view_gps_mapping_show.Text)
            f.menu_view_gps_mapping_show.PerformClick()
            Assert.False(gps.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub SensorEventsTakeTheirMarkerFromTheNearestUsableRawFix()
        Using fixture As New RecordingFixture(open:=False)
            Dim db = Sqlite.Open(Path.Combine(fixture.rec.Root, "video", "bus12-20091030-123000-00.db"))
            Const ins = "insert into sensor(time, name, label, value, pin) values (?, ?, ?, ?, ?)"
            ' At the alarm at 10 s only three satellites; at the one at 30 s a fix whose checksum
            ' is written with a leading zero.
            Sqlite.Exec(db, ins, TestRecording.Bus12Start + 10, "gps-raw", "gps-raw", "$GPGGA,123030,4916.500,N,12307.300,W,1,03,0.9,545,M,46.9,,,*0E", 0)
            Sqlite.Exec(db, ins, TestRecording.Bus12Start + 30, "gps-raw", "gps-raw", "$GPGGA,123030,4916.500,N,12307.300,W,1,08,0.9,545,M,46.9,,,*05", 0)
            Sqlite.Close(db)
            fixture.f.file_open({fixture.rec.Root})
            Dim c = VideoClipOf(fixture.f, "bus12")
            Assert.Equal(1, c.m_nCoords)
            Assert.Equal(3, c.m_markerCoord(0).sensorName)
            Assert.Equal(49 + 16.5 / 60, c.m_markerCoord(0).coord.Latitude(), 5)
        End Using
    End Sub

    <Fact>
    Public Sub ShowMapWithoutGpsBuildsTheNoDataPage()
        Using fixture As New RecordingFixture(withGps:=False)
            Dim f = fixture.f
            f.menu_view_gps_mapping_show.PerformClick()
            Dim gps As form_gps = Field(f, "m_form_gps")
            Assert.True(gps.IsNoData())
            Assert.Contains("/html/No_GPS_Data.png", Page(f))
            Assert.True(File.Exists(Path.Combine(f.exe_path, "html", "No_GPS_Data.png")))

            ' Once the page's script reports it loaded, a fix from the player (degrees + minutes /
            ' 100) within a degree of 0,0 builds the map there.
            gps.PageReady()
            ' The fix is in degrees plus minutes / 100: 0.3 is 0° 30' = 0.5, and -0.15 is 0° 15' =
            ' -0.25, which gives the expected centre.
            Invoke(f, "GPSRefresh", f.m_player, New AxGLPlayerCtlLib.Events_GPSRefreshEvent With {.lat = 0.3, .lon = -0.15})
            Assert.Contains("center: new google.maps.LatLng(0.5, -0.25),", Page(f))
        End Using
    End Sub

    <Fact>
    Public Sub VehicleLocatorAndRouteSwitchTheirCaptionsAndAreKeptForTheNextStart()
        Using fixture As New RecordingFixture()
            Dim f = fixture.f
            f.menu_view_vehicle_locator.PerformClick()
            f.menu_view_vehicle_route.PerformClick()
            Assert.Equal("Hide Vehicle Locator", f.menu_view_vehicle_locator.Text)
            Assert.Equal("Hide Vehicle Route", f.menu_view_vehicle_route.Text)
            ' A second main form started now must read back both flags set by the first, along
            ' with the route caption.
            Using g As main_form = StartMainForm(True)
                Assert.True(g.m_bShowVehicleLocator)
                Assert.True(g.m_bShowVehicleRoute)
                Assert.Equal("Hide Vehicle Route", g.menu_view_vehicle_route.Text)
            End Using
            f.menu_view_vehicle_route.PerformClick()
            Assert.Equal("Show Vehicle Route", f.menu_view_vehicle_route.Text)
            Assert.False(f.m_bShowVehicleRoute)
        End Using
    End Sub

    ''' <summary>
    ''' Compares coordinates within 1e-5 degree, the precision of the encoded polyline.
    ''' </summary>
    Private Class RoundedComparer
        Implements IEqualityComparer(Of Double)
        Public Overloads Function Equals(ByVal x As Double, ByVal y As Double) As Boolean Implements IEqualityComparer(Of Double).Equals
            Return Math.Abs(x - y) < 0.00001
        End Function
        Public Overloads Function GetHashCode(ByVal obj As Double) As Integer Implements IEqualityComparer(Of Double).GetHashCode
            ' Every value hashes to 0, so two values that are close but not identical still land
            ' together and are decided by Equals.
            Return 0
        End Function
    End Class

End Class
