Imports GPSBoy_CF.GPS
Imports GPSBoy_CF.MapSaved
Imports GPSBoy_CF.Compass
Imports System.Drawing

Public Class GPSBoyCF
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Set while UpdateDisplay runs so that a Timer1 tick arriving before it finishes skips the
    ''' refresh instead of re-entering it.
    ''' </summary>
    Private m_Updating As Boolean
    Public myGPS As GPS
    Private myCompass As Compass
    ''' <summary>
    ''' Open only when Go ran with emulation selected; UpdateDisplay feeds its lines to myGPS.Input.
    ''' </summary>
    Private fEmulate As System.IO.StreamReader
    ''' <summary>
    ''' Open only when Logging was already on at the time Go ran; turning logging on later leaves
    ''' this Nothing, and UpdateDisplay then writes nothing.
    ''' </summary>
    Private fLogData As System.IO.StreamWriter

    Public Sub New()
       MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

   End Sub

#End Region

   Public Shared Sub Main()
      Application.Run(New GPSBoyCF())
   End Sub

    ''' <summary>
    ''' Trims the assembly location to everything up to and including its last backslash, so a file
    ''' name can be appended directly, as Load does with "compass.bmp".
    ''' </summary>
    Shared ReadOnly Property AppPath() As String
        Get
            Dim strPath As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase
            strPath = strPath.Substring(0, strPath.LastIndexOf("\") + 1)
            Return strPath
        End Get
    End Property
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Go()
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        StopGPS()
    End Sub

    ''' <summary>
    ''' Every step sits in one Try with an empty Catch, so a failure such as a missing bitmap
    ''' silently skips the steps after it. SelectPort(1) matches the designer's default check on
    ''' COM1 and replaces the designer's 500 ms timer interval.
    ''' </summary>
    Private Sub GPSBoyCF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            myGPS = New GPS
            myCompass = New Compass
            m_Updating = False
            SelectPort(1)
            lblStatus.ForeColor = Color.Red
            lblStatus.Text = "AWAITING FIX"
            lblUTC.ForeColor = Color.Red
            lblDate.ForeColor = Color.DarkCyan
            lblLat.ForeColor = Color.DarkGreen
            lblLong.ForeColor = Color.OrangeRed
            lblBigSpeed.ForeColor = Color.MediumBlue
            myCompass.BmpFile = AppPath & "compass.bmp"
            myCompass.Bearing = 0
            picCompass.Image = myCompass.Bitmap
            ' A copy, as the compass makes: the bitmap read from the file is not drawn on screen.
            picSatTrack.Image = New Bitmap(New Bitmap(AppPath & "TarWeb.bmp"))
            tbbGo.Style = ToolBarButtonStyle.PushButton
        Catch eX As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Drives the whole display: each tick runs one UpdateDisplay unless the previous one is still
    ''' in progress.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Not m_Updating Then UpdateDisplay()
    End Sub

   ''' <summary>
   ''' The port items act as a radio group: each handler clears every other check, including
   ''' Emulate, before selecting its port number.
   ''' </summary>
   Private Sub mnuCOM1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCOM1.Click
      mnuCOM1.Checked = True
      mnuCOM2.Checked = False
      mnuCOM3.Checked = False
      mnuCOM4.Checked = False
        mnuCOM5.Checked = False
        mnuFileEmulate.Checked = False
      SelectPort(1)
   End Sub

   Private Sub mnuCOM2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCOM2.Click
      mnuCOM1.Checked = False
      mnuCOM2.Checked = True
      mnuCOM3.Checked = False
      mnuCOM4.Checked = False
        mnuCOM5.Checked = False

        mnuFileEmulate.Checked = False
        SelectPort(2)
   End Sub

   Private Sub mnuCOM3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCOM3.Click
      mnuCOM1.Checked = False
      mnuCOM2.Checked = False
      mnuCOM3.Checked = True
      mnuCOM4.Checked = False
        mnuCOM5.Checked = False

        mnuFileEmulate.Checked = False
        SelectPort(3)
   End Sub

   Private Sub mnuCOM4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCOM4.Click
      mnuCOM1.Checked = False
      mnuCOM2.Checked = False
      mnuCOM3.Checked = False
      mnuCOM4.Checked = True
        mnuCOM5.Checked = False

        mnuFileEmulate.Checked = False
        SelectPort(4)
   End Sub

   Private Sub mnuCOM5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCOM5.Click
      mnuCOM1.Checked = False
        mnuCOM2.Checked = False
        mnuCOM3.Checked = False
        mnuCOM4.Checked = False
        mnuCOM5.Checked = True

        mnuFileEmulate.Checked = False
        SelectPort(5)
    End Sub

   ''' <summary>
   ''' Port 0 is the value that SelectPort and the timer treat as file replay.
   ''' </summary>
   Private Sub mnuFileEmulate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileEmulate.Click
      mnuCOM1.Checked = False
      mnuCOM2.Checked = False
      mnuCOM3.Checked = False
      mnuCOM4.Checked = False
      mnuCOM5.Checked = False

      mnuFileEmulate.Checked = True
      SelectPort(0)
   End Sub

   ''' <summary>
   ''' Only flips myGPS.Logging; the log file itself is opened by Go, so this must be checked before
   ''' Go for output to be saved.
   ''' </summary>
   Private Sub mnuLogData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLogData.Click
      If mnuLogData.Checked = False Then
         mnuLogData.Checked = True
         myGPS.Logging = True
      Else
         mnuLogData.Checked = False
         myGPS.Logging = False
      End If
   End Sub

   ''' <summary>
   ''' The order matters: the current myGPS.Output is shown and logged before the next emulated
   ''' lines are fed in, so each tick logs what the previous tick's input produced. Any exception is
   ''' shown in lblStatus, and Finally always clears m_Updating.
   ''' </summary>
   Sub UpdateDisplay()
      m_Updating = True
      Try
         Try
            Dim i As Integer
                lblLat.Text = myGPS.Lat
                lblLong.Text = myGPS.Lng
                lblDate.Text = myGPS.SatDate.Date
                lblUTC.Text = Format(myGPS.SatDate, "HH:mm:ss")
                lblStatus.Text = myGPS.Status
                lblAlt.Text = "Alt: " & myGPS.Altitude
                lblTrack.Text = myCompass.Dir & " (" & myCompass.Bearing & ")"
               lblBigSpeed.Text = Int(myGPS.Speed)

            lstSats.Items.Clear()
                ' Sats, Elev, Azim and Strength are read as parallel arrays indexed from 0. Each
                ' satellite is plotted onto the image already in picSatTrack, so dots accumulate
                ' over time into tracks.
                For i = 1 To UBound(myGPS.Sats) + 1
                    lstSats.Items.Add(" " & myGPS.Sats(i - 1) & "-" & myGPS.Elev(i - 1) & "-" & myGPS.Azim(i - 1) & "-" & myGPS.Strength(i - 1))
                    picSatTrack.Image = PlotSat(myGPS.Sats(i - 1), myGPS.Elev(i - 1), myGPS.Azim(i - 1), picSatTrack.Image)

                Next
                Dim myOutput As String = myGPS.Output
                txtDisplay.Text = myOutput

                If myGPS.Logging Then
                    If Not IsNothing(fLogData) Then
                        fLogData.WriteLine(myOutput)
                    End If
                End If
                ' Replay advances five lines per tick. With the 10 ms interval that SelectPort
                ' sets for port 0, this replays much faster than live input.
                If myGPS.Emulate Then
                    Static replayEnd As Date
                    For i = 1 To 5
                        Dim line As String = fEmulate.ReadLine()
                        ' The end of the replay file stops the GPS, as Stop would, once the reading
                        ' thread has had a pass (100 ms) to parse the last lines and a tick has
                        ' shown them.
                        If line Is Nothing Then
                            If replayEnd = Nothing Then replayEnd = Now
                            If Now > replayEnd.AddMilliseconds(300) Then StopGPS()
                            Exit For
                        End If
                        ' Any line read means the end is yet to come, also after a Stop pressed
                        ' while the last lines were waiting.
                        replayEnd = Nothing
                        myGPS.Input = line & vbCrLf
                    Next
                End If

            myCompass.Bearing = myGPS.Bearing
            picCompass.Image = myCompass.Bitmap
            Call PlotSpeed(picSpeed, myGPS.Speed, myGPS.MaxSpeed)
        Catch ex As Exception
            lblStatus.Text = ex.Message
        End Try
      Finally
         m_Updating = False
      End Try
   End Sub

   ''' <summary>
   ''' Guards PlotSpeed against re-entry, as m_Updating does for UpdateDisplay.
   ''' </summary>
   Private myPicSpd As Boolean

   ''' <summary>
   ''' Draws a vertical bar at one pixel row per speed unit, counted from the bottom. Rows up to
   ''' curspd are green, the rest white, and the row at CInt(maxspd) red. With the 16x100 picSpeed,
   ''' curspd 42.7 and maxspd 60, rows 0 to 42 are green and bitmap row 100-60-1 = 39 is red.
   ''' </summary>
   Sub PlotSpeed(ByVal pb As PictureBox, ByVal curspd As Double, ByVal maxspd As Double)
        If myPicSpd Then Exit Sub
        myPicSpd = True
        Try
            Dim x As Integer, y As Integer
            Try
                Dim bm As New Bitmap(pb.Width, pb.Height)
                For x = 0 To bm.Width - 1
                    For y = 0 To bm.Height - 1
                        ' Row y counts upward from the bottom edge, hence Height - y - 1.
                        If y > curspd Then bm.SetPixel(x, bm.Height - y - 1, Color.White) Else bm.SetPixel(x, bm.Height - y - 1, Color.Green)
                        If y = CInt(maxspd) Then bm.SetPixel(x, bm.Height - y - 1, Color.Red)
                    Next
                Next
                pb.Image = bm
            Catch ex As Exception

            End Try
        Finally
            myPicSpd = False
        End Try
    End Sub
    ''' <summary>
    ''' Places a single pixel on a 100x100 sky plot centred at (50,50): the zenith at the centre, the
    ''' horizon on the edge. Adding 270 makes azimuth 0 point up and 90 point right. For example,
    ''' azimuth 90 and elevation 36 give angle 0 and radius 30, so the pixel lands at (80,50). A
    ''' point outside the bitmap makes SetPixel throw, and the Catch leaves bm unchanged.
    ''' </summary>
    Function PlotSat(ByVal satname As Short, ByVal elevation As Short, ByVal azimuth As Short, Optional ByRef bm As Bitmap = Nothing) As Bitmap
        Const RADIUS = 100
        Const ORIGINX = 50
        Const ORIGINY = 50
        Dim x As Single = RADIUS
        Dim y As Single = RADIUS
        Dim c As Color = GetSatColor(satname)
        Try
            ' The fallback loads the file name without AppPath, so it resolves against the current
            ' directory.
            If IsNothing(bm) Then bm = New Bitmap("TarWeb.bmp")
            azimuth = (azimuth + 270) Mod 360
            x = (90 - elevation) * (RADIUS / 2) / 90 * Math.Cos(CDeg(azimuth))
            y = (90 - elevation) * (RADIUS / 2) / 90 * Math.Sin(CDeg(azimuth))
            bm.SetPixel(ORIGINX + x, ORIGINY + y, c)
        Catch ex As Exception

        End Try
        Return bm
    End Function
    ''' <summary>
    ''' Cycles five colours by satellite number: numbers that differ by 5 share a colour. Any number
    ''' outside 1 to 32 gets black.
    ''' </summary>
    Function GetSatColor(ByVal sat As Short) As Color
        Try
            Select Case sat
                Case 1, 6, 11, 16, 21, 26, 31
                    Return Color.Red
                Case 2, 7, 12, 17, 22, 27, 32
                    Return Color.DarkGreen
                Case 3, 8, 13, 18, 23, 28
                    Return Color.DarkBlue
                Case 4, 9, 14, 19, 24, 29
                    Return Color.Brown
                Case 5, 10, 15, 20, 25, 30
                    Return Color.Magenta
            End Select
        Catch
        Finally

        End Try
        Return Color.Black
    End Function


   Sub PlotBearings(ByRef Pic As Control, ByRef satbear As Double)
      'Sub to plot satellite tracking
   End Sub

   ''' <summary>
   ''' Multiplies by pi/180, that is, it converts a degree value to radians for Math.Cos and
   ''' Math.Sin.
   ''' </summary>
   Private Function CDeg(ByVal degrees As Double) As Double
      Return degrees * Math.PI / 180
   End Function

   Sub PlotLines(ByRef Pic As Control)
      'Sub to draw altitude lines on distance accross current altitude bar
   End Sub

   Sub DrawCurrAlt(ByRef Pic As Panel, ByRef val_Renamed As Short, ByRef Range As Short, ByRef base As Short)
   End Sub

   Sub DrawCurrSpeed(ByRef Pic As Panel, ByRef speed As Short)
      'sub to draw current speed bar
   End Sub

   ''' <summary>
   ''' The dialog result is not checked, and whatever FileName holds is returned. A path that cannot
   ''' be opened makes the StreamReader in Go throw, and Go's Catch stops the GPS.
   ''' </summary>
   Function GetEmulationFile() As String
      dlgOpenEmulate.InitialDirectory = AppPath
      dlgOpenEmulate.Filter = "GPS Files (*.gps)|*.gps|All Files (*.*)|*.*"
      dlgOpenEmulate.ShowDialog()
      Return dlgOpenEmulate.FileName
   End Function

   Function GetOutputFile() As String
      dlgSaveOutput.InitialDirectory = AppPath
        dlgSaveOutput.Filter = "GPS Files (*.gps)|*.gps|All Files (*.*)|*.*"
      dlgSaveOutput.ShowDialog()
      Return dlgSaveOutput.FileName
   End Function

    ''' <summary>
    ''' File replay polls every 10 ms, while serial ports poll every 100 ms.
    ''' </summary>
    Private Sub SelectPort(ByVal NewPort As Integer)
        myGPS.Port = NewPort
        If NewPort = 0 Then
            Timer1.Interval = 10
        Else
            Timer1.Interval = 100
        End If
    End Sub

    Private Sub mnuMapSaved_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMapSaved.Click
        With New MapSaved
            .Show()
        End With
    End Sub

    ''' <summary>
    ''' The indices follow the order in which the designer adds the buttons: Go, Stop, Options, Map.
    ''' </summary>
    Private Sub TBar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles TBar.ButtonClick
        Select Case TBar.Buttons.IndexOf(e.Button)
            Case 0
                Call Go()
            Case 1
                Call StopGPS()
            Case 2
                Call ShowOpts()
            Case 3
                With New MapSaved
                    .Show()
                End With
        End Select
    End Sub
    ''' <summary>
    ''' Failures are swallowed so Stop can always be pressed. The timer is disabled only if CloseGPS
    ''' did not throw. The log and replay files are closed, and a later Go opens new ones.
    ''' </summary>
    Private Sub StopGPS()
        Try
            myGPS.CloseGPS()
            Timer1.Enabled = False
            If Not IsNothing(fLogData) Then
                fLogData.Close()
                fLogData = Nothing
            End If
            If Not IsNothing(fEmulate) Then fEmulate.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The replay and log files are requested first, with the timer stopped and an earlier replay
    ''' file closed; the timer starts once both are open and StartGPS reports success. A failure
    ''' opening either file closes the GPS.
    ''' </summary>
    Private Sub Go()
        Try
            Timer1.Enabled = False
            If Not IsNothing(fEmulate) Then fEmulate.Close()
            If myGPS.Emulate Then fEmulate = New System.IO.StreamReader(GetEmulationFile())
            If myGPS.Logging Then fLogData = New System.IO.StreamWriter(GetOutputFile())
            If myGPS.StartGPS Then
                Timer1.Enabled = True
            End If
        Catch ex As Exception
            myGPS.CloseGPS()
            Timer1.Enabled = False
        End Try
    End Sub
    Private Sub mnuOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions.Click
        Call ShowOpts()
    End Sub

    ''' <summary>
    ''' The coordinates from the modal GPSInit dialog are copied only when Coords.Lat is below 999.
    ''' The labels are refreshed either way, showing the current myGPS values.
    ''' </summary>
    Private Sub ShowOpts()
        With New GPSInit()
            .ShowDialog()
            If .Coords.Lat < 999 Then
                myGPS.Lat = .Coords.Lat
                myGPS.Lng = .Coords.Lng
            End If
            lblLong.Text = myGPS.Lng
            lblLat.Text = myGPS.Lat
        End With

    End Sub

    Private Sub lblUTC_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblUTC.ParentChanged

    End Sub

    Private Sub mnuFileStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileStop.Click
        Call StopGPS()
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        Me.Close()
    End Sub

    Private Sub mnuFileGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileGo.Click
        Call Go()
    End Sub
End Class
