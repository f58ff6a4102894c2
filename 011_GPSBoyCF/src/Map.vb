Public Class Map

    Private m_bmp As Bitmap
    Private m_URL As String

    ''' <summary>
    ''' m_lat and m_lng are the map's center, and m_latw and m_lngw are its full height and width in
    ''' degrees. OnMap and the pixel scaling in Plot and GrPlot both read these fields, so the span
    ''' must describe the bitmap currently held.
    ''' </summary>
    Private m_lat As Double
    Private m_lng As Double
    Private m_latw As Double
    Private m_lngw As Double

    Private m_latc As Double
    Private m_lngc As Double

    ''' <summary>
    ''' m_xc and m_yc hold the pixel of the last plotted point, and GrPlot draws its next line
    ''' segment from there. The value (0,0) is treated as no previous point.
    ''' </summary>
    Private m_xc As Integer
    Private m_yc As Integer

    Public ReadOnly Property Bitmap() As System.Drawing.Image
        Get
            Return m_bmp
        End Get
    End Property

    Public ReadOnly Property URL() As String
        Get
            Return m_URL
        End Get
    End Property

    Public ReadOnly Property imgwidth() As Integer
        Get
            Return m_bmp.Width
        End Get
    End Property

    Public ReadOnly Property imgheight() As Integer
        Get
            Return m_bmp.Height
        End Get
    End Property

    Public ReadOnly Property centerlat() As Double
        Get
            Return m_lat
        End Get
    End Property

    Public ReadOnly Property centerlong() As Double
        Get
            Return m_lng
        End Get
    End Property

    Public ReadOnly Property viewwidth() As Double
        Get
            Return m_lngw
        End Get
    End Property

    Public ReadOnly Property viewheight() As Double
        Get
            Return m_latw
        End Get
    End Property

    Public ReadOnly Property leftlong() As Double
        Get
            Dim test As Double
            Return test
        End Get
    End Property

    Public ReadOnly Property rightlong() As Double
        Get
            Dim test As Double
            Return test
        End Get
    End Property

    Public ReadOnly Property toplat() As Double
        Get
            Dim test As Double
            Return test
        End Get
    End Property

    Public ReadOnly Property bottomlat() As Double
        Get
            Dim test As Double
            Return test
        End Get
    End Property

    Public Function latlongtopoint(ByVal lat As Double, ByVal lng As Double) As Point
        Dim test As Point
        Return test
    End Function

    ''' <summary>
    ''' The bounds are inclusive. A point is rejected only if it lies more than half the span from
    ''' the center on either axis. For example, with a center latitude of 28.382 and a span of 0.04,
    ''' the allowed latitudes run from 28.362 to 28.402.
    ''' </summary>
    Public Function OnMap(ByVal lat As Double, ByVal lng As Double) As Boolean
        If lat > m_lat + (m_latw / 2) Then
            Return False
        ElseIf lat < m_lat - (m_latw / 2) Then
            Return False
        ElseIf lng > m_lng + (m_lngw / 2) Then
            Return False
        ElseIf lng < m_lng - (m_lngw / 2) Then
            Return False
        End If
        Return True
    End Function

    Public Function Online() As Boolean
        Dim URL As String
        Dim hwRequest As System.Net.HttpWebRequest
        Dim hwResponse As System.Net.HttpWebResponse

        URL = "http://www.microsoft.com/"

        ' The function reports True only when the request completes with HTTP 200. Any other
        ' status, and any exception, leaves it False.
        Online = False
        Try
            hwRequest = System.Net.WebRequest.Create(URL)
            hwResponse = hwRequest.GetResponse

            If hwResponse.StatusCode = Net.HttpStatusCode.OK Then
                Online = True
            End If
        Catch eWeb As System.Net.WebException
            Online = False
        Catch eGeneral As Exception
            Online = False
        Finally
            hwRequest = Nothing
            If Not hwResponse Is Nothing Then hwResponse.Close()
            hwResponse = Nothing
        End Try
    End Function

    Public Sub GetNewMap(ByVal lat As Double, ByVal lng As Double)

        ' If either coordinate is exactly zero, the current bitmap and URL are left unchanged.
        If lat = 0 Or lng = 0 Then Exit Sub

        Dim hwResponse As System.Net.HttpWebResponse
        Try
            Dim hwRequest As System.Net.HttpWebRequest

            'http://tiger.census.gov/cgi-bin/mapgen?&lat=28.3455&lon=-81.5002&wid=0.08&ht=0.08&iwd=300&iht=300
            '&mark=x

            ' The numbers are written with a decimal point in any culture.
            m_URL = "http://tiger.census.gov/cgi-bin/mapgen?&lat=" & lat.ToString(Globalization.CultureInfo.InvariantCulture) & "&lon=" & lng.ToString(Globalization.CultureInfo.InvariantCulture) & _
                        "&wid=" & m_lngw.ToString(Globalization.CultureInfo.InvariantCulture) & "&ht=" & m_latw.ToString(Globalization.CultureInfo.InvariantCulture) & "&iwd=300&iht=300"

            ' The URL property returns the m_URL just built, so the request asks for a 300x300
            ' image that uses the current degree spans.
            hwRequest = System.Net.WebRequest.Create(URL)
            hwRequest.ContentType = "image/gif"

            hwResponse = hwRequest.GetResponse
            Dim stream As IO.Stream = hwResponse.GetResponseStream()

            ' The bitmap is replaced only if the stream decodes. Any failure is swallowed by the
            ' empty Catch and leaves the previous map in place; the response is closed either way.
            ' A copy, since SetPixel cannot draw on the GIF's indexed pixels, and the GIF is
            ' released; the new map is centred on the position asked for.
            Using gif As New Bitmap(stream)
                m_bmp = New Bitmap(gif)
            End Using
            m_lat = lat
            m_lng = lng
        Catch ex As Exception
        Finally
            If Not hwResponse Is Nothing Then hwResponse.Close()
        End Try
    End Sub

    Public Function Plot(ByVal lat As Double, ByVal lng As Double) As Boolean
        If OnMap(lat, lng) = False Then Return False

        ' xdist is the latitude offset in pixels and ydist is the longitude offset in pixels. For
        ' example, on a 300x300 map centered at 28.382,-81.509 with a span of 0.04, the point
        ' 28.392,-81.499 gives xdist = -75 and ydist = -75. That yields pixel (225,75), which is
        ' right of and above the center.
        Dim xdist As Double = (m_lat - lat) * (m_bmp.Height / m_latw)
        Dim ydist As Double = (m_lng - lng) * (m_bmp.Width / m_lngw)

        ' Assigning these Doubles to Integer rounds them to the nearest pixel; a point within half
        ' a pixel of the right or bottom edge takes the last pixel.
        Dim xp As Integer = Math.Min((m_bmp.Width / 2) - ydist, m_bmp.Width - 1)
        Dim yp As Integer = Math.Min((m_bmp.Height / 2) + xdist, m_bmp.Height - 1)

        m_bmp.SetPixel(xp, yp, Color.Red)

        m_xc = xp
        m_yc = yp
        m_latc = lat
        m_lngc = lng

        Return True
    End Function

    ''' <summary>
    ''' GrPlot uses the same mapping as Plot, but it also connects the new point to the previous one
    ''' with a red line drawn through gr.
    ''' </summary>
    Public Function GrPlot(ByVal lat As Double, ByVal lng As Double, ByVal gr As Graphics, ByRef img As Bitmap) As Boolean
        If OnMap(lat, lng) = False Then Return False

        Dim xdist As Double = (m_lat - lat) * (m_bmp.Height / m_latw)
        Dim ydist As Double = (m_lng - lng) * (m_bmp.Width / m_lngw)

        Dim xp As Integer = Math.Min((m_bmp.Width / 2) - ydist, m_bmp.Width - 1)
        Dim yp As Integer = Math.Min((m_bmp.Height / 2) + xdist, m_bmp.Height - 1)

        If m_xc = 0 And m_yc = 0 Then
            m_bmp.SetPixel(xp, yp, Color.Red)
        Else
            m_bmp.SetPixel(xp, yp, Color.Red)
            Using pen As New Pen(Color.Red)
                gr.DrawLine(pen, xp, yp, m_xc, m_yc)
            End Using
            ' After a segment is drawn, the map bitmap becomes the caller's img. Later plots and
            ' the size properties then use that image.
            m_bmp = img
        End If

        m_xc = xp
        m_yc = yp
        m_latc = lat
        m_lngc = lng

        Return True
    End Function

    ''' <summary>
    ''' The start-up map is a file in the application folder. Its center and 0.04 degree spans are
    ''' fixed here and must match that image.
    ''' </summary>
    Public Sub New()
        m_bmp = New Bitmap(New Bitmap(GPSBoyCF.AppPath & "disney.gif"))

        m_lat = 28.382
        m_lng = -81.509
        m_latw = 0.04
        m_lngw = 0.04

        m_latc = m_lat
        m_lngc = m_lng

        m_xc = 0
        m_yc = 0
    End Sub
End Class
