' Shows either a map or a status image in an embedded web browser, whose HTML is written into an
' in-memory stream and handed to the browser as its document stream. Each GenerateHTML* method
' records which kind of page it built, rewrites the stream through GenerateHTMLHeader and
' WriteLine, and then calls RefreshPage to load it. The form is the page's scripting object, so
' page script calls PageReady, which tells the main form the HTML has loaded. The main form then
' drives named script functions through InvokeScript for the map centre, vehicle marker, routes
' and markers. A user close or a minimize hides the window instead of destroying it.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.IO

Public Class form_gps

    ''' <summary>
    ''' Owning form: it positions and sizes this window on load and receives the HTMLLoaded
    ''' callback.
    ''' </summary>
    Private m_mainForm As main_form
    Private m_htmlPath As String
    ''' <summary>
    ''' Set from the value that the addRoute script call returns, and reset by Clear; HasRoutes
    ''' reports it.
    ''' </summary>
    Private m_hasRoutes As Boolean
    ''' <summary>
    ''' Set from the value that the addMarker script call returns, and reset by Clear; HasMarkers
    ''' reports it.
    ''' </summary>
    Private m_hasMarkers As Boolean
    ''' <summary>
    ''' Kind of page last generated. It is None after construction and after Clear.
    ''' </summary>
    Private Enum PageContents
        None
        NoData
        NoService
        NoConnection
        Map
    End Enum
    ''' <summary>
    ''' Holds the current page's HTML. The same stream is truncated and rewritten for each page and
    ''' given to the browser as its DocumentStream.
    ''' </summary>
    Private m_page As MemoryStream = New MemoryStream()
    Private m_contents As PageContents

    Public Sub New(ByRef main_form As main_form, ByVal exe_path As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        m_mainForm = main_form

        ' Combine adds the trailing separator, and Replace turns it into a URL-style path; for
        ' example, exe_path C:\app gives C:/app/html/.
        m_htmlPath = System.IO.Path.Combine(exe_path, "html\").Replace("\", "/")

        m_contents = PageContents.None
        m_hasRoutes = False
        m_hasMarkers = False

        ' Exposes this form's public members to page script as window.external, which is how the
        ' generated pages call PageReady.
        Me.WebBrowser.ObjectForScripting = Me
    End Sub

    Private Sub gps_form_load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Places the window against the main form's right edge, aligned with its top and matching
        ' its height.
        Me.Location = New Point(m_mainForm.Right, m_mainForm.Top)
        Me.Height = m_mainForm.Height
    End Sub

    Private Sub gps_form_Closing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a user-initiated close is turned into a hide, so the form and its loaded page
        ' survive; closes for other reasons go ahead.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Minimizing hides the form; the other window states need no action.
    ''' </summary>
    Private Sub gps_form_resized(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        Select Case Me.WindowState
            Case FormWindowState.Minimized
                Me.Hide()
            Case FormWindowState.Maximized, FormWindowState.Normal
        End Select
    End Sub

    ''' <summary>
    ''' Shadows Form.Show so that a form hidden while minimized comes back in the Normal state.
    ''' Calls made through a Form-typed reference run the base Show instead.
    ''' </summary>
    Public Shadows Sub Show()
        MyBase.Show()
        Select Case Me.WindowState
            Case FormWindowState.Minimized
                Me.WindowState = FormWindowState.Normal
            Case FormWindowState.Normal, FormWindowState.Maximized
        End Select
    End Sub

    ''' <summary>
    ''' Called from page script through window.external once a page is ready (from initialize on the
    ''' map page, or from the script on a status page), and relayed to the main form.
    ''' </summary>
    Public Sub PageReady()
        m_mainForm.HTMLLoaded()
    End Sub

    ''' <summary>
    ''' Like the other script wrappers below, it does nothing while the browser has no document.
    ''' </summary>
    Public Sub UpdateMapCentre(ByVal lat As Double, ByVal lon As Double)
        If (WebBrowser.Document IsNot Nothing) Then
            Dim params() As Object = New Object() {lat, lon}

            ' Passes lat and lon in order to the page's setMapCentre function, which recentres the
            ' map.
            WebBrowser.Document.InvokeScript("setMapCentre", params)
        End If
    End Sub

    Public Sub UpdateVehicleLocation( _
    ByVal lat As Double, _
    ByVal lon As Double)
        If (WebBrowser.Document IsNot Nothing) Then
            Dim params() As Object = New Object() {lat, lon}

            ' setVehicleLocation moves the vehicle marker and also stores the position that the
            ' snap-to control pans to.
            WebBrowser.Document.InvokeScript("setVehicleLocation", params)
        End If
    End Sub

    Public Sub ShowVehicleLocation()
        If (WebBrowser.Document IsNot Nothing) Then
            WebBrowser.Document.InvokeScript("showVehicle")
        End If
    End Sub

    Public Sub HideVehicleLocation()
        If (WebBrowser.Document IsNot Nothing) Then
            WebBrowser.Document.InvokeScript("hideVehicle")
        End If
    End Sub

    ''' <summary>
    ''' The argument order must match the script signature addRoute(nLevels, sColour, sPoints,
    ''' sLevels).
    ''' </summary>
    Public Sub AddRoute(ByRef encodedPolyline As PolyLine)
        If (WebBrowser.Document IsNot Nothing) Then
            Dim params() As Object = New Object() _
            {encodedPolyline.GetNumLevels(), _
             encodedPolyline.GetColour(), _
             encodedPolyline.GetEncodedPoints(), _
             encodedPolyline.GetEncodedLevels()}

            ' The script returns the routes array length after the push, or 0 if building the
            ' polyline threw. A positive value therefore means at least one route exists, and a
            ' Nothing result converts to 0 and clears the flag.
            Dim value As Integer = CInt(WebBrowser.Document.InvokeScript("addRoute", params))
            If (value > 0) Then
                m_hasRoutes = True
            Else
                m_hasRoutes = False
            End If
        End If
    End Sub

    Public Sub ClearRoutes()
        If (WebBrowser.Document IsNot Nothing) Then
            ' The flag is reset here only when the script returns a positive value, whereas Clear
            ' resets it unconditionally.
            Dim value As Integer = CInt(WebBrowser.Document.InvokeScript("clearRoutes"))
            If (value > 0) Then
                m_hasRoutes = False
            End If
        End If
    End Sub

    Public Sub ShowRoutes()
        If (WebBrowser.Document IsNot Nothing) Then
            WebBrowser.Document.InvokeScript("showRoutes")
        End If
    End Sub

    Public Sub HideRoutes()
        If (WebBrowser.Document IsNot Nothing) Then
            WebBrowser.Document.InvokeScript("hideRoutes")
        End If
    End Sub

    Public Sub AddMarker()
        If (WebBrowser.Document IsNot Nothing) Then
            ' An empty argument array, since addMarker takes no parameters.
            Dim params() As Object = New Object(-1) {}

            ' A missing or non-positive result (Nothing converts to 0) clears the flag.
            Dim value As Integer = CInt(WebBrowser.Document.InvokeScript("addMarker", params))
            If (value > 0) Then
                m_hasMarkers = True
            Else
                m_hasMarkers = False
            End If
        End If
    End Sub

    Public Sub ClearMarkers()
        If (WebBrowser.Document IsNot Nothing) Then
            Dim value As Integer = CInt(WebBrowser.Document.InvokeScript("clearMarkers"))
            If (value > 0) Then
                m_hasMarkers = False
            End If
        End If
    End Sub

    Public Sub ShowMarkers()
        If (WebBrowser.Document IsNot Nothing) Then
            WebBrowser.Document.InvokeScript("showMarkers")
        End If
    End Sub

    Public Sub HideMarkers()
        If (WebBrowser.Document IsNot Nothing) Then
            WebBrowser.Document.InvokeScript("hideMarkers")
        End If
    End Sub

    ''' <summary>
    ''' Empties the page buffer and all state, then blanks the browser. Stop cancels any pending
    ''' navigation first, and if the browser throws, it is stopped again and the exception is
    ''' dropped.
    ''' </summary>
    Public Sub Clear()
        ' Rewinding and truncating to zero length ensures that no bytes from the previous page
        ' remain.
        m_page.Position = 0
        m_page.SetLength(0)

        m_hasRoutes = False
        m_hasMarkers = False
        m_contents = PageContents.None

        Try
            WebBrowser.Stop()
            WebBrowser.DocumentText = ""
        Catch ex As Exception
            WebBrowser.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' These state checks reflect the last GenerateHTML* call, not whether the browser has finished
    ''' loading that page.
    ''' </summary>
    Public Function IsMap() As Boolean
        Return m_contents = PageContents.Map
    End Function

    Public Function IsNoData() As Boolean
        Return m_contents = PageContents.NoData
    End Function

    Public Function IsNoConnection() As Boolean
        Return m_contents = PageContents.NoConnection
    End Function

    Public Function IsNoService() As Boolean
        Return m_contents = PageContents.NoService
    End Function

    Public Function HasRoutes() As Boolean
        Return m_hasRoutes
    End Function

    Public Function HasMarkers() As Boolean
        Return m_hasMarkers
    End Function

    Public Sub RefreshPage()
        m_page.Flush()
        ' Rewinds so the browser reads the whole page from its first byte; WriteLine leaves the
        ' position at the end.
        m_page.Position = 0

        Try
            WebBrowser.Stop()
            WebBrowser.DocumentStream = m_page
        Catch ex As Exception
            WebBrowser.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Appends text as UTF-8 without a byte order mark, followed by CRLF, at the current position.
    ''' For example, "&lt;br/&gt;" adds 5 + 2 = 7 bytes.
    ''' </summary>
    Private Sub WriteLine(ByVal text As String)
        Dim converted As Byte() = System.Text.Encoding.UTF8.GetBytes(text)

        m_page.Write(converted, 0, converted.Length)
        converted = System.Text.Encoding.UTF8.GetBytes(vbCrLf)
        m_page.Write(converted, 0, converted.Length)
    End Sub

    ''' <summary>
    ''' Truncates the buffer and writes everything from the doctype through the closing head tag.
    ''' Callers must then write the body and the closing html tag and call RefreshPage.
    ''' X-UA-Compatible IE=edge asks the browser control to use its newest document mode.
    ''' </summary>
    Private Sub GenerateHTMLHeader(ByVal sTitle As String)
        m_page.Position = 0
        m_page.SetLength(0)

        WriteLine("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Strict//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-strict.dtd"">")
        WriteLine("<html xmlns=""http://www.w3.org/1999/xhtml"" xmlns:v=""urn:schemas-microsoft-com:vml"">")
        WriteLine("<head>")
        WriteLine("<meta http-equiv=""X-UA-Compatible"" content=""IE=edge""/>")
        WriteLine("<title>" & sTitle & "</title>")
        WriteLine("<style type=""text/css"">")
        WriteLine("html, body {width: 100%; height: 100%;}")
        WriteLine("body {margin-top: 0px; margin-right: 0px; margin-left: 0px; margin-bottom: 0px;}")
        ' The container starts at half the page height and is pulled up by 200px; the content
        ' inside it is 640x480 and centred horizontally.
        WriteLine("#container {")
        WriteLine("position:absolute;")
        WriteLine("top:50%;")
        WriteLine("margin-top:-200px;")
        WriteLine("left: 0;")
        WriteLine("width: 100%")
        WriteLine("}")
        WriteLine("#content {")
        WriteLine("width:640px;")
        WriteLine("margin-left:auto;")
        WriteLine("margin-right:auto;")
        WriteLine("height:480px;")
        WriteLine("}")
        WriteLine("</style>")
        WriteLine("</head>")
    End Sub

    ''' <summary>
    ''' Status page showing the no-data image from the html folder. PageReady is called from
    ''' window.onload, so it fires after the image has loaded.
    ''' </summary>
    Public Sub GenerateHTMLNoData(ByVal sTitle As String)
        m_contents = PageContents.NoData
        GenerateHTMLHeader(sTitle)

        WriteLine("<body scroll=no>")
        WriteLine("<div id=""container""><div id=""content""><img src=""file:///" & m_htmlPath & "No_GPS_Data.png""></div></div>")
        WriteLine("<script type=""text/javascript"">")
        WriteLine("window.onload = function () { window.external.PageReady(); };")
        WriteLine("</script>")
        WriteLine("</body>")
        WriteLine("</html>")

        RefreshPage()
    End Sub

    ''' <summary>
    ''' Same layout as the no-data page, but with the no-connection image.
    ''' </summary>
    Public Sub GenerateHTMLNoConnection(ByVal sTitle As String)
        m_contents = PageContents.NoConnection
        GenerateHTMLHeader(sTitle)

        WriteLine("<body scroll=no>")
        WriteLine("<div id=""container""><div id=""content""><img src=""file:///" & m_htmlPath & "No_Internet_Connection.png""></div></div>")
        WriteLine("<script type=""text/javascript"">")
        WriteLine("window.onload = function () { window.external.PageReady(); };")
        WriteLine("</script>")
        WriteLine("</body>")
        WriteLine("</html>")

        RefreshPage()
    End Sub

    ''' <summary>
    ''' Same layout as the no-data page, but with the no-service image.
    ''' </summary>
    Public Sub GenerateHTMLNoService(ByVal sTitle As String)
        m_contents = PageContents.NoService
        GenerateHTMLHeader(sTitle)

        WriteLine("<body scroll=no>")
        WriteLine("<div id=""container""><div id=""content""><img src=""file:///" & m_htmlPath & "No_Mapping_Service.png""></div></div>")
        WriteLine("<script type=""text/javascript"">")
        ' Here PageReady runs inline while the script is parsed, not from window.onload as on the
        ' other status pages.
        WriteLine("window.external.PageReady()")
        WriteLine("</script>")
        WriteLine("</body>")
        WriteLine("</html>")

        RefreshPage()
    End Sub

    ''' <summary>
    ''' Builds the map page, which loads the Maps JavaScript API v3 with its geometry library. On
    ''' window load, initialize creates the map at the given centre and zoom, adds the snap-to
    ''' control and a hidden vehicle marker, calls PageReady and hides the loading overlay. Any
    ''' exception in initialize is swallowed, so PageReady is then never called and "Connecting..."
    ''' stays on screen.
    ''' </summary>
    Public Sub GenerateHTMLMap(ByVal sTitle As String, _
                               ByVal dCenterLat As Double, _
                               ByVal dCenterLon As Double, _
                               ByVal nZoomLevel As Integer)
        m_contents = PageContents.Map
        GenerateHTMLHeader(sTitle)

        WriteLine("<body scroll=no>")
        WriteLine("<div id=""loading"" style=""position:absolute; width:100%; text-align:center; top:50%; margin-top:-32px;"">")
        WriteLine("<img src=""file:///" & m_htmlPath & "loading.gif"" border=0>")
        WriteLine("<br/>")
        WriteLine("<span style=""color:#0066CC; font-size:14pt ; font-weight:bold; font-family:'Arial Black'"">Connecting...</span>")
        WriteLine("</div>")
        WriteLine("<script src=""http://maps.googleapis.com/maps/api/js?v=3&amp;libraries=geometry&amp;sensor=true"" type=""text/javascript""></script>")
        WriteLine("<script type=""text/javascript"">")
        WriteLine("<!--")

        WriteLine("var map;")
        WriteLine("var mgr;")
        WriteLine("var vehicleMarker;")
        WriteLine("var vehicleLatLng;")
        WriteLine("var routes = [];")
        WriteLine("var markers = [];")
        WriteLine("var order = 0;")

        WriteLine("function initialize() {")
        WriteLine("try {")

        WriteLine("window.map = new google.maps.Map(document.getElementById(""map_canvas""), {")
        ' Invariant culture keeps '.' as the decimal separator; in a locale using commas, 51.5
        ' would otherwise become "51,5" and split into two JavaScript arguments.
        WriteLine("center: new google.maps.LatLng(" & dCenterLat.ToString(Globalization.CultureInfo.InvariantCulture) & ", " & dCenterLon.ToString(Globalization.CultureInfo.InvariantCulture) & "),")
        WriteLine("zoom: " & nZoomLevel & ",")
        WriteLine("zoomControlOptions: {")
        WriteLine("position: google.maps.ControlPosition.LEFT_TOP")
        WriteLine("},")
        WriteLine("streetViewControl: false,")
        WriteLine("panControl: false,")
        WriteLine("mapTypeId: google.maps.MapTypeId.ROADMAP")
        WriteLine("});")
        WriteLine("window.map.controls[google.maps.ControlPosition.TOP_LEFT].push(new SnapToControl());")
        WriteLine("window.vehicleMarker = new google.maps.Marker( {")
        ' The marker starts at 0,0 and hidden until setVehicleLocation and showVehicle are
        ' invoked.
        WriteLine("position: new google.maps.LatLng(0,0),")
        WriteLine("visible: false,")
        WriteLine("clickable: false,")
        WriteLine("icon: ""file:///" & m_htmlPath & "darkgreen_location.png"",")
        WriteLine("map: window.map")
        WriteLine("});")
        ' PageReady is called before the overlay is hidden. The main form may call back into the
        ' functions defined later in this script, which already exist because the whole script
        ' block is parsed before load fires.
        WriteLine("window.external.PageReady();")
        WriteLine("document.all.loading.style.display=""none"";")

        WriteLine("} catch(e) {")
        WriteLine("}")
        WriteLine("}")

        ' Builds the custom map control: a padded container holding a clickable image that pans to
        ' the last vehicle position.
        WriteLine("function SnapToControl() {")
        WriteLine("var container = document.createElement(""div"");")
        WriteLine("var snapToDiv = document.createElement(""div"");")
        WriteLine("container.style.paddingLeft = ""8px"";")
        WriteLine("container.style.paddingTop = ""8px"";")
        WriteLine("container.style.paddingBottom = ""1px"";")
        WriteLine("container.style.paddingRight = ""8px"";")
        WriteLine("snapToDiv.style.textDecoration = ""none"";")
        WriteLine("snapToDiv.style.color = ""#0000cc"";")
        WriteLine("snapToDiv.style.backgroundColor = ""white"";")
        WriteLine("snapToDiv.style.font = ""small Arial"";")
        WriteLine("snapToDiv.style.borderStyle =""solid"";")
        WriteLine("snapToDiv.style.borderWidth =""1px"";")
        WriteLine("snapToDiv.style.borderColor =""DarkGrey"";")
        WriteLine("snapToDiv.style.padding = ""0px"";")
        WriteLine("snapToDiv.style.textAlign = ""center"";")
        WriteLine("snapToDiv.style.cursor = ""pointer"";")
        WriteLine("container.appendChild(snapToDiv);")
        WriteLine("container.index = -1;")
        WriteLine("snapToDiv.innerHTML = '<img title=""Snap-To Vehicle"" src=""file:///" & m_htmlPath & "snapTo.png"">';")
        WriteLine("google.maps.event.addDomListener(snapToDiv, ""click"", function() { snapToVehicle(); });")
        WriteLine("return container;")
        WriteLine("}")

        WriteLine("function orderOfCreation(markers, b) {")
        WriteLine("return markers.Order;")
        WriteLine("}")

        WriteLine("function setMapCentre(lat, lon) {")
        WriteLine("try {")
        WriteLine("window.map.setCenter(new google.maps.LatLng(lat, lon));")
        WriteLine("} catch(e) {")
        WriteLine("}")
        WriteLine("}")

        WriteLine("function snapToVehicle() {")
        WriteLine("try {")
        ' Does nothing until setVehicleLocation has stored a position.
        WriteLine("if (null != window.vehicleLatLng) {")
        WriteLine("window.map.panTo(window.vehicleLatLng);")
        WriteLine("}")
        WriteLine("} catch(e) {")
        WriteLine("}")
        WriteLine("}")

        WriteLine("function setVehicleLocation(lat, lon) {")
        WriteLine("try {")
        WriteLine("window.vehicleLatLng = new google.maps.LatLng(lat, lon);")
        WriteLine("window.vehicleMarker.setPosition(window.vehicleLatLng);")
        WriteLine("} catch(e) {")
        WriteLine("}")
        WriteLine("}")

        WriteLine("function showVehicle() {")
        WriteLine("try {")
        WriteLine("window.vehicleMarker.setVisible(true);")
        WriteLine("} catch(e) {")
        WriteLine("}")
        WriteLine("}")

        WriteLine("function hideVehicle() {")
        WriteLine("try {")
        WriteLine("window.vehicleMarker.setVisible(false);")
        WriteLine("} catch(e) {")
        WriteLine("}")
        WriteLine("}")

        ' Returns the new length of window.routes, or 0 if building the polyline threw before the
        ' push.
        WriteLine("function addRoute(nLevels, sColour, sPoints, sLevels) {")
        WriteLine("var len = 0;")
        WriteLine("try {")
        WriteLine("var line = new google.maps.Polyline({")
        WriteLine("visible: true,")
        WriteLine("clickable: false,")
        WriteLine("strokeWeight: 8,")
        WriteLine("strokeOpacity: 0.5,")
        WriteLine("strokeColor: sColour.valueOf(),")
        ' Decodes the encoded-polyline point string passed in as sPoints, using the geometry
        ' library.
        WriteLine("path: google.maps.geometry.encoding.decodePath(sPoints.valueOf()),")
        WriteLine("levels: decodeLevels(sLevels.valueOf()),")
        WriteLine("map: window.map")
        WriteLine("});")
        WriteLine("len = window.routes.push(line);")
        WriteLine("} catch(e) {")
        WriteLine("}")
        WriteLine("return len;")
        WriteLine("}")

        ' Each character gives one level equal to its code minus 63; for example, "?" (63) gives 0
        ' and "A" (65) gives 2.
        WriteLine("function decodeLevels(encodedLevelsString) {")
        WriteLine("var decodedLevels = [];")
        WriteLine("for (var i = 0; i < encodedLevelsString.length; ++i) {")
        WriteLine("var level = encodedLevelsString.charCodeAt(i) - 63;")
        WriteLine("decodedLevels.push(level);")
        WriteLine("}")
        WriteLine("return decodedLevels;")
        WriteLine("}")

        WriteLine("function clearRoutes() {")
        WriteLine("try {")
        WriteLine("} catch(e) {")
        WriteLine("}")
        WriteLine("return 0;")
        WriteLine("}")

        WriteLine("function showRoutes() {")
        WriteLine("try {")
        ' for..in over the array visits each stored index, so every route added so far is shown.
        WriteLine("for (key in window.routes) {")
        WriteLine("window.routes[key].setVisible(true);")
        WriteLine("}")
        WriteLine("} catch(e) {")
        WriteLine("}")
        WriteLine("}")

        WriteLine("function hideRoutes() {")
        WriteLine("try {")
        WriteLine("for (key in window.routes) {")
        WriteLine("window.routes[key].setVisible(false);")
        WriteLine("}")
        WriteLine("} catch(e) {")
        WriteLine("}")
        WriteLine("}")

        WriteLine("function addMarker() {")
        WriteLine("try {")
        WriteLine("} catch(e) {")
        WriteLine("}")
        WriteLine("}")
        WriteLine("function clearMarkers() {")
        WriteLine("try {")
        WriteLine("} catch(e) {")
        WriteLine("}")
        WriteLine("return 0;")
        WriteLine("}")
        WriteLine("function showMarkers() {")
        WriteLine("try {")
        WriteLine("} catch(e) {")
        WriteLine("}")
        WriteLine("}")
        WriteLine("function hideMarkers() {")
        WriteLine("try {")
        WriteLine("} catch(e) {")
        WriteLine("}")
        WriteLine("}")

        WriteLine("try {")
        ' If the API script failed to load, google is undefined and this throws. The catch leaves
        ' the page showing the loading overlay, with no initialize call.
        WriteLine("google.maps.event.addDomListener(window, ""load"", initialize);")
        WriteLine("} catch(e) {")
        WriteLine("}")

        WriteLine("-->")
        WriteLine("</script>")
        ' The map canvas fills the page, and it is in the DOM by the time the load event runs
        ' initialize.
        WriteLine("<div id=""map_canvas"" style=""width: 100%; height: 100%;""></div>")

        WriteLine("</body>")
        WriteLine("</html>")

        RefreshPage()
    End Sub
End Class
