Imports System.Net
Imports System.IO
''' <summary>
''' Form that keeps the map to display in m_bmp. The constructor loads a stored picture, and each
''' Get click replaces it only when a download succeeds.
''' </summary>
Public Class GetMap

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_bmp = New Bitmap("\windows\Hampton01.bmp")
        txtLat.Text = "40.916"
        txtLong.Text = "-72.35"
        txtScale.Text = "0.040"
        picMap.Image = m_bmp
    End Sub

    ''' <summary>
    ''' Bitmap shown in picMap. GetNewMap overwrites it only after a complete image decodes, so a
    ''' failed request leaves the previous map in place.
    ''' </summary>
    Private m_bmp As Bitmap
    Private m_URL As String
    Public Shared Sub Main()
        Application.Run(New GetMap)
    End Sub

    Public Function Online() As Boolean
        Dim iphostentry As IPHostEntry
        Dim hostName As String
        Dim currentIP As IPAddress
        Online = False
        'First get the hostname of the current machine
        hostName = Dns.GetHostName
        'get the ipAddress list of the current machine
        iphostentry = Dns.Resolve(hostName)
        'Output the IPAddresses, searching for a nonzero IP Address
        For Each currentIP In iphostentry.AddressList
            If (Not currentIP.ToString.Equals("127.0.0.1")) And (Not currentIP.ToString.Equals("255.255.255.255")) Then
                Online = True
                txtIP.Text = currentIP.ToString
                Exit For
            End If
        Next
    End Function
    Public Sub GetNewMap(ByVal lat As Double, ByVal lng As Double)
        ' A zero latitude or longitude skips the request, so m_bmp keeps its current image.
        If lat = 0 Or lng = 0 Then
            Exit Sub
        End If

        Dim hwrs As WebResponse
        Try
            Dim sr As Stream
            Dim sURL As String
            Dim req As HttpWebRequest
            ' txtScale.Text is used unparsed for both the width and the height, so the requested
            ' area is square. The coordinates are written with a decimal point in any culture.
            sURL = "http://tiger.census.gov/cgi-bin/mapgen?&lat=" & lat.ToString(Globalization.CultureInfo.InvariantCulture) & "&lon=" & lng.ToString(Globalization.CultureInfo.InvariantCulture) & "&wid=" & txtScale.Text & "&ht=" & txtScale.Text & "&iwd=300&iht=300"
            req = HttpWebRequest.Create(sURL)
            hwrs = req.GetResponse
            sr = hwrs.GetResponseStream()
            ' If this line or any earlier step throws, the Catch below shows why before the
            ' assignment happens, so m_bmp keeps its old image. The image replaced is released.
            Dim old As Bitmap = m_bmp
            m_bmp = New Bitmap(sr)
            old.Dispose()
        Catch e As Exception
            MessageBox.Show(e.Message)
        Finally
            If Not hwrs Is Nothing Then hwrs.Close()
        End Try
    End Sub

    Private Sub btnGet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGet.Click
        If Me.Online Then
            ' CType parses both text boxes as Doubles using the current culture. The scale is read
            ' inside GetNewMap as raw text. A box that holds no number is named in a message.
            Try
                Me.GetNewMap(CType(txtLat.Text, Double), CType(txtLong.Text, Double))
            Catch ex As InvalidCastException
                MessageBox.Show(ex.Message)
            End Try
        End If
        ' Runs whether or not a download happened, so the box shows either the new map or the
        ' image already in m_bmp.
        picMap.Image = m_bmp
    End Sub

    Private Sub GetMap_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class
