Imports System
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Partial Public Class frmConnect
	
	Public Sub New()
		MyBase.New()
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		
		'Add any initialization after the InitializeComponent() call
		
	End Sub
	
	Public Shared Sub Main() 
		Application.Run(New frmConnect()) 
	End Sub
	
	''' <summary>
	''' Each step writes its label before the next one starts, so the user sees the install path and
	''' IP address before the slower web calls run.
	''' </summary>
	Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
		
		
		'Show Path
		Dim strUrl As String
		strUrl = Assembly.GetExecutingAssembly.GetName.CodeBase
		' This keeps the path up to and including the last separator (a backslash on the device), so
		' "\Program Files\App\App.exe" gives "\Program Files\App\"; with none, -1 + 1 = 0 gives an
		' empty string.
		strUrl = strUrl.Substring(0, strUrl.LastIndexOf(Path.DirectorySeparatorChar) + 1)
		txtPath.Text = strUrl
		' show IP addr
		txtIPAddr.Text = "0.0.0.0"
		
		Dim strHostName As String
		strHostName = Dns.GetHostName()
		
		Dim hostEntry As System.Net.IPHostEntry
		hostEntry = Dns.Resolve(strHostName)
		txtIPAddr.Text = hostEntry.AddressList(0).ToString()
		
		
		' Lets the labels repaint before the blocking web request holds the UI thread.
		Application.DoEvents()
		
		txtPing.Text = Online() & " ms"
		
		Application.DoEvents()
		
		'Get GIF
		
		Dim SMS As Long
		SMS = Now.Ticks
		
		' The measured time covers both the download and the decoding; the picture shows nothing
		' when GetNewMap returns Nothing.
		picGet.Image = GetNewMap(28.504, -81.374)
		
		Dim SME As Long
		SME = Now.Ticks
		
		
		' One tick is 100 ns, so dividing by 10000 gives milliseconds: 25,000,000 ticks shows 2500
		' ms.
		txtGet.Text = (SME - SMS) / 10000 & " ms"
		
	End Sub
	
	''' <summary>
	''' Returns 0 when creating the request or getting the response throws, because that value is
	''' set at the top and never replaced.
	''' </summary>
	Public Function Online() As Long
		Online = 0   ' used as return value
		Dim intOnline As Boolean
		Dim RTi_1, RTi_2 As TimeSpan
		Dim request As HttpWebRequest
		Dim response As HttpWebResponse
		
		' need way to ping a site to check for 
		' active internet connection
		Dim url As String = "http://www.microsoft.com/"
		intOnline = False
		Try
			Dim S, E As Long
			
			RTi_1 = New TimeSpan(Now.Ticks)
			S = Now.Ticks
			request = CType(WebRequest.Create(url), HttpWebRequest)
			response = CType(request.GetResponse(), HttpWebResponse)
			RTi_2 = New TimeSpan(Now.Ticks)
			E = Now.Ticks
			
			Online = RTi_2.Subtract(RTi_1).TotalMilliseconds
			If response.StatusCode = 200 Then
				' Only a status of 200 replaces the earlier value with the whole elapsed time in
				' milliseconds.
				Online = (E - S) / 10000
				intOnline = True
			End If
		Catch wEX As WebException
			intOnline = False
		Catch ex As Exception
			intOnline = False
		Finally
			request = Nothing
			If Not response Is Nothing Then response.Close()
			response = Nothing
		End Try
	End Function
	
	
	Function GetNewMap(lat As Double, lng As Double) As Bitmap
		' A zero in either coordinate returns Nothing without making a request.
		If lat = 0 Or lng = 0 Then
			Return Nothing
		End If
		
		
		Dim response As HttpWebResponse
		Try
			
			Dim url As String
			url = "http://tiger.census.gov/cgi-bin/mapgen?&lat=" & lat.ToString(Globalization.CultureInfo.InvariantCulture) & "&lon=" & lng.ToString(Globalization.CultureInfo.InvariantCulture) & "&wid=1&ht=1&iwd=300&iht=300"
			
			Dim request As HttpWebRequest
			request = CType(WebRequest.Create(url), HttpWebRequest)
			request.ContentType = "image/gif"
			response = CType(request.GetResponse, HttpWebResponse)
			Dim _ResponseFromServer As Stream = response.GetResponseStream
			Dim _BitMap As New Bitmap(_ResponseFromServer)
			Return _BitMap
		Catch ex As Exception
			
		Finally
			' The response is closed whether or not its picture could be read.
			If Not response Is Nothing Then response.Close()
		End Try
	End Function
	
End Class
