' Drives the GPS reader of 011_GPSBoyCF in three ways: with NMEA text pushed through Input, with a
' receiver on a pseudo-terminal, and with a replay run by the main form. It then checks the map,
' compass, sky plot and options forms. Reader tests poll Status until it reads SATS OK or a
' deadline passes, close the reader, and only then assert.
Imports System.IO
Imports GPSBoy_CF

''' <summary>
''' 011_GPSBoyCF: NMEA from a replay file and from the receiver stand-in on a port, and the display
''' pieces that rest on it.
''' </summary>
<TestFixture>
Public Class GpsTests

    <OneTimeSetUp>
    Public Sub WorkInTheProgramFolder()
        ' Relative names such as disney.gps resolve against this folder; the current directory is
        ' process-wide and other fixtures move it, so it is set here for this fixture.
        Environment.CurrentDirectory = Output("011_GPSBoyCF/src")
    End Sub

    ''' <summary>
    ''' Returns after success or after the timeout without failing; the caller's assertion on Status
    ''' then reports a timeout.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal gps As GPS, ByVal seconds As Integer)
        Dim until As Date = Now.AddSeconds(seconds)
        While gps.Status <> "SATS OK" AndAlso Now < until
            Threading.Thread.Sleep(100)
        End While
    End Sub

    <Test>
    Public Sub ReplayedSentencesGivePositionSpeedAltitudeAndSatellites()
        Dim gps As New GPS
        gps.Emulate = True
        ' Each line gets back the CR LF that ReadAllLines strips, and all five are queued before
        ' the reader starts.
        For Each line As String In File.ReadAllLines("disney.gps").Take(5)
            gps.Input = line & vbCrLf
        Next
        Assert.IsTrue(gps.StartGPS())
        WaitFor(gps, 3)
        gps.CloseGPS()
        Assert.AreEqual("SATS OK", gps.Status)
        Assert.AreEqual(28.382, gps.Lat, 0.001)
        Assert.AreEqual(-81.505, gps.Lng, 0.001)
        Assert.AreEqual(17.1 * 1.151, gps.Speed, 0.01)
        Assert.AreEqual(359, gps.Bearing)
        ' 30.0 m over the geoid is 98 feet.
        Assert.AreEqual(98, gps.Altitude)
        Assert.AreEqual(New Integer() {1, 3, 5, 7, 9, 11, 13, 15, 17, 19, 21, 23}, gps.Sats.Take(12).ToArray())
    End Sub

    <Test>
    Public Sub SentenceSplitAcrossReadsGivesTheFixSouthAndEastInADayFirstCulture()
        Dim culture As Globalization.CultureInfo = Globalization.CultureInfo.DefaultThreadCurrentCulture
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ' Under the NMEA RMC layout, 4807.038,S is 48 degrees 7.038 minutes south, so 48 +
            ' 7.038/60 = 48.1173 negated; 01131.000,E is 11 + 31/60 = 11.516667; 123519 and 230394
            ' are 12:35:19 on 23 March 1994 UTC.
            Dim rmc As String = "$GPRMC,123519,A,4807.038,S,01131.000,E,022.4,084.4,230394,003.1,W*6A"
            Dim gps As New GPS
            gps.Emulate = True
            ' Thirty characters stop mid-field, so the reader must keep the partial sentence until
            ' the rest comes.
            gps.Input = rmc.Substring(0, 30)
            Assert.IsTrue(gps.StartGPS())
            Threading.Thread.Sleep(300)
            gps.Input = rmc.Substring(30) & vbCrLf
            WaitFor(gps, 3)
            gps.CloseGPS()
            Assert.AreEqual("SATS OK", gps.Status)
            ' de-DE writes decimals with a comma, so these values match only if the fields are
            ' parsed without the thread culture.
            Assert.AreEqual(-48.1173, gps.Lat, 0.00001)
            Assert.AreEqual(11.516667, gps.Lng, 0.00001)
            Assert.AreEqual(22.4 * 1.151, gps.Speed, 0.01)
            Assert.AreEqual(New Date(1994, 3, 23, 12, 35, 19, DateTimeKind.Utc), gps.SatDate.ToUniversalTime())
        Finally
            Globalization.CultureInfo.DefaultThreadCurrentCulture = culture
        End Try
    End Sub

    <Test>
    Public Sub ReceiverOnAPortGivesAFix()
        ' The helper links a pseudo-terminal named for COM3 to the receiver stub replaying
        ' track.txt, so Port 3 must match that name.
        Dim receiver As Process = GpsReceiver("COM3")
        Try
            Dim gps As New GPS
            gps.Port = 3
            Assert.IsTrue(gps.StartGPS())
            WaitFor(gps, 8)
            gps.CloseGPS()
            Assert.AreEqual("SATS OK", gps.Status)
            Assert.AreEqual(28.382, gps.Lat, 0.005)
            Assert.AreEqual(-81.509, gps.Lng, 0.005)
        Finally
            Kill(receiver)
        End Try
    End Sub

    <Test>
    Public Sub ReplayEndsOnTheLastFixOfTheFile()
        Dim form As New GPSBoyCF
        form.Show()
        CType(Member(form, "mnuFileEmulate"), MenuItem).PerformClick()
        ' As Go does with disney.gps chosen in its dialog.
        form.GetType().GetField("fEmulate", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, New StreamReader("disney.gps"))
        Assert.IsTrue(form.myGPS.StartGPS())
        Dim timer As Timer = Member(form, "Timer1")
        timer.Enabled = True
        ' A Windows Forms timer ticks only while messages are pumped, so the loop calls DoEvents
        ' until the form turns Timer1 off at the end of the file or 60 seconds pass.
        Dim until As Date = Now.AddSeconds(60)
        While timer.Enabled AndAlso Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.IsFalse(timer.Enabled)
        ' The label shows the time of the file's last fix, so the replay ran to the end.
        Assert.AreEqual("20:44:30", CType(Member(form, "lblUTC"), Label).Text)
        form.Close()
    End Sub

    <Test>
    Public Sub MoveMapCentresANewMapOnEachPosition()
        ' Each map test uses its own port, and the helper points the default web proxy at it, so
        ' map requests reach the local service.
        Dim service As Process = MapService(8128)
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Dim form As New MapSaved
            form.Show()
            Dim gps As GPS = Member(form, "PlotGPS")
            Dim map As Map = Member(form, "m_Map")
            ' The position is sent with a decimal point in a comma culture too.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            For Each lat As Double In New Double() {28.39, 28.4, 28.41}
                gps.Lat = lat
                gps.Lng = -81.5
                Dim started As Date = Now
                CType(Member(form, "btnUpdateMap"), Button).PerformClick()
                Assert.That(Now - started, Iz.LessThan(TimeSpan.FromSeconds(10)))
                Assert.AreEqual(lat, map.centerlat)
                Assert.AreSame(map.Bitmap, CType(Member(form, "picMap"), PictureBox).Image)
            Next
            ' A replay file that is not there is named in a message, and no replay starts.
            CType(Member(form, "txtReplay"), TextBox).Text = "missing.gps"
            ' The helper presses the first button of each message box, so the modal box cannot
            ' block the click; exactly one must appear.
            Assert.AreEqual(1, MessageBoxesShownBy(AddressOf CType(Member(form, "btnRead"), Button).PerformClick))
            Assert.IsFalse(CType(Member(form, "Timer1"), Timer).Enabled)
            form.Close()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            Kill(service)
        End Try
    End Sub

    <Test>
    Public Sub CompassNamesTheBandAroundEachDirection()
        Dim compass As New Compass
        ' Both 10 and 350 give N, so the north band wraps through 0.
        Dim expected As New Dictionary(Of Integer, String) From {{10, "N"}, {350, "N"}, {30, "NE"}, {100, "E"}, {180, "S"}, {260, "W"}, {400, "--"}}
        For Each pair In expected
            compass.Bearing = pair.Key
            Assert.AreEqual(pair.Value, compass.Dir, "bearing " & pair.Key)
        Next
    End Sub

    <Test>
    Public Sub SkyPlotPutsTheZenithAtTheCentre()
        Dim form As New GPSBoyCF
        Dim plot As New Bitmap(100, 100)
        form.PlotSat(1, 90, 0, plot)
        form.PlotSat(2, 18, 90, plot)
        ' On a 100 by 100 bitmap the centre is (50,50); the first call lands there in red, the
        ' second 40 pixels to the right in dark green.
        Assert.AreEqual(Color.Red.ToArgb(), plot.GetPixel(50, 50).ToArgb())
        Assert.AreEqual(Color.DarkGreen.ToArgb(), plot.GetPixel(90, 50).ToArgb())
    End Sub

    <Test>
    Public Sub OptionsListEveryStateAndSetAPosition()
        File.Copy(Path.Combine(Root(), "004_XMLCF/src/latlong.xml"), "latlong.xml", True)
        Dim options As New GPSInit
        options.Show()
        Dim states As ListBox = Member(options, "lbxStates")
        Assert.AreEqual(2, states.Items.Count)
        states.SelectedIndex = 0
        CType(Member(options, "lbxTowns"), ListBox).SelectedIndex = 1
        Assert.AreEqual(28.382, options.Coords.Lat)
        Assert.AreEqual(-81.509, options.Coords.Lng)
        options.Close()
    End Sub

    <Test>
    Public Sub SavedMapTakesRedPoints()
        Dim map As New Map
        ' A point inside the map returns True and is painted red at (225,75); 28.5 lies outside,
        ' giving False.
        Assert.IsTrue(map.Plot(28.392, -81.499))
        Assert.AreEqual(Color.Red.ToArgb(), CType(map.Bitmap, Bitmap).GetPixel(225, 75).ToArgb())
        Assert.IsFalse(map.Plot(28.5, -81.509))
        ' Within half a pixel of the bottom right corner: the last pixel.
        Assert.IsTrue(map.Plot(28.36204, -81.48904))
        Assert.AreEqual(Color.Red.ToArgb(), CType(map.Bitmap, Bitmap).GetPixel(299, 299).ToArgb())
    End Sub

End Class
