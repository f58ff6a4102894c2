Imports MSCommSDE
Public Class GPS

    ''' <summary>
    ''' The single serial channel shared by OpenPort, InitializeComm, the reading thread and
    ''' SendGPSInitStrings.
    ''' </summary>
    Private m_Comm As New MSCommSDE.MSCommSDE
    ''' <summary>
    ''' Gates each pass of the reading loop; the parsers drop it while they run and restore it in
    ''' Finally.
    ''' </summary>
    Private m_CanRead As Boolean = False
    Private m_Port As Integer
    Private m_MaxSpeed As Double = 0.0
    ''' <summary>
    ''' Declared with upper bound 12, so each array has 13 slots indexed 0 to 12, filled by ParseGSV
    ''' four satellites per GSV message.
    ''' </summary>
    Dim m_Sats(12) As Integer
    Dim m_Elev(12) As Integer
    Dim m_Azim(12) As Integer
    Dim m_Strength(12) As Integer
    Private m_strInput As String
    ''' <summary>
    ''' Text received but not yet split into sentences, carried from one pass of GPSProcess to the
    ''' next.
    ''' </summary>
    Private m_strUnparsed As String
    Private m_strCurrent As String
    Private m_Mode As GPSMode
    Private m_Processing As Boolean
    Private m_Logging As Boolean = False
    Private m_LogString As String = ""
    ''' <summary>
    ''' Filled by the Input setter and emptied by the reading thread on each emulated pass.
    ''' </summary>
    Private m_EmulateInput As String = ""
    ''' <summary>
    ''' The reading thread that StartGPS started last.
    ''' </summary>
    Private m_Thread As Threading.Thread
    Private m_Lat As Double = 0.0
    Private m_Long As Double = 0.0
    Private m_Speed As Double = 0.0
    ''' <summary>
    ''' 999 marks that no RMC heading has been parsed yet.
    ''' </summary>
    Private m_Bearing As Integer = 999
    Private m_Alt As Double = 0.0
    ''' <summary>
    ''' Set from the device clock when the object is created, until an RMC sentence supplies the
    ''' receiver's time.
    ''' </summary>
    Private m_SatDate As Date = Now
    Private m_Status As String


    Public Enum GPSMode As Integer
        GPS_NMEA_0183 = 1
        GPS_RTCM_104 = 2
    End Enum


    '
    '  Property Mode
    '
    Public Property Mode() As GPSMode
        Get

            Return m_Mode

        End Get

        Set(ByVal value As GPSMode)

            m_Mode = value

        End Set
    End Property

    Protected Sub Dispose(ByVal disposing As Boolean)

    End Sub

    '
    '  Read-only property Sats
    '
    Public ReadOnly Property Sats() As Integer()
        Get
            ' The live array is returned, so callers see slots overwritten later by the reading
            ' thread.
            Return m_Sats
        End Get
    End Property

    '
    '  Read-only property Strength
    '
    Public ReadOnly Property Strength() As Integer()
        Get
            Return m_Strength
        End Get
    End Property

    '
    '  Read-only property Elevations
    '
    Public ReadOnly Property Elev() As Integer()
        Get
            Return m_Elev
        End Get
    End Property

    '
    '  Read-only property Azimuths
    '
    Public ReadOnly Property Azim() As Integer()
        Get
            Return m_Azim
        End Get
    End Property
    Public ReadOnly Property Status() As String
        Get
            Return m_Status
        End Get
    End Property
    '
    '  Read-only property MaxSpeed
    '
    Public ReadOnly Property MaxSpeed() As Double
        Get
            Return m_MaxSpeed
        End Get
    End Property

    '
    '  Property CanRead
    '
    Public ReadOnly Property CanRead() As Boolean
        Get
            Return m_CanRead
        End Get
    End Property
    '
    '  Initialize communication channel
    '
    Function OpenPort() As Boolean
        ' Already open means success; otherwise the port number is applied before opening and the
        ' result is read back from IsOpen.
        If m_Comm.IsOpen = True Then
            Return True
        Else
            m_Comm.PortID = m_Port
            m_Comm.OpenPort()

            If m_Comm.IsOpen = True Then
                Return True
            Else
                Return False
            End If

        End If
    End Function

    Sub ClosePort()
        If (m_Comm.IsOpen = True) Then
            With m_Comm
                .ClosePort()
            End With
        End If

    End Sub

    '
    '  Property Emulate
    '
    Public Property Emulate() As Boolean

        Get
            ' Port 0 is the emulation marker. Setting Emulate to False changes nothing, so leaving
            ' emulation means assigning a real Port.
            If m_Port = 0 Then
                Return True
            Else
                Return False
            End If
        End Get

        Set(ByVal value As Boolean)

            If value = True Then
                m_Port = 0
            End If

        End Set
    End Property
    Public Property Lat() As Double

        Get
            Return m_Lat
        End Get

        Set(ByVal value As Double)

            m_Lat = value

        End Set
    End Property
    Public Property Lng() As Double

        Get
            Return m_Long
        End Get

        Set(ByVal value As Double)

            m_Long = value

        End Set
    End Property
    Public Property SatDate() As Date

        Get
            Return m_SatDate
        End Get

        Set(ByVal value As Date)

            m_SatDate = value

        End Set
    End Property
    '
    '  Property Speed
    '
    Public ReadOnly Property Speed() As Double

        Get
            Return m_Speed
        End Get

    End Property
    '
    '  Property Bearing
    '
    Public ReadOnly Property Bearing() As Integer

        Get
            Return m_Bearing
        End Get

    End Property
    '
    '  Property Altitude
    '
    Public ReadOnly Property Altitude() As Integer

        Get
            ' CInt rounds m_Alt to the nearest whole number.
            Return CInt(m_Alt)
        End Get

    End Property
    Public Property Port() As Integer

        Get
            Return m_Port
        End Get

        Set(ByVal value As Integer)

            m_Port = value

        End Set
    End Property
    Public Property Logging() As Boolean

        Get
            Return m_Logging
        End Get

        Set(ByVal value As Boolean)

            m_Logging = value

        End Set
    End Property


    '
    'Read only property Output
    '
    Public ReadOnly Property Output() As String
        Get
            ' Hands back the accumulated log once and clears it. The reading thread appends live
            ' input to m_LogString only while Logging is set, and this getter drains it then.
            If Logging = True Then

                SyncLock Me
                    Dim x As String = m_LogString

                    m_LogString = ""

                    Return x
                End SyncLock
            Else
                Return ""
            End If

        End Get

    End Property

    '
    'Write only Property Input - for Emulation
    '
    Public WriteOnly Property Input() As String
        Set(ByVal value As String)
            ' Appends, so several writes between passes queue up and are parsed together.
            SyncLock Me
                m_EmulateInput &= value
            End SyncLock

        End Set

    End Property

    '  Start the reading thread and GPS
    '
    Function StartGPS() As Boolean
        ' Only a live port is opened and configured; emulation needs no channel.
        If Emulate = False Then
            InitializeComm()
        End If


        If m_Comm.IsOpen = True Or Emulate = True Then
            '
            ' Start GPS by setting the CanRead status.  The GPS
            ' reading thread picks up the change on its next pass.
            '
            m_CanRead = True
            ' m_Processing keeps the thread's loop alive, while m_CanRead decides whether each
            ' pass reads.
            m_Processing = True

            '******************************************
            'External GPS
            '******************************************
            m_Status = "PORT " & m_Port
            Dim gpsThread As System.Threading.Thread
            ' Each call starts its own thread running GPSProcess; it becomes m_Thread, and a thread
            ' started before it stops at its next pass.
            gpsThread = New System.Threading.Thread(AddressOf GPSProcess)
            m_Thread = gpsThread
            ' A background thread, so closing the windows ends the program even while it reads.
            gpsThread.IsBackground = True
            gpsThread.Start()
            Return True
        Else
            '
            ' Someone somewhere didn't initialize the GPS port, so
            ' give up trying to read data from it.
            '
            m_Status = "NO PORT"
            Return False
        End If
    End Function

    Sub CloseGPS()

        ' The loop sees this only at its next test, which can come after a two-second sleep on a
        ' live port.
        m_Processing = False
        m_CanRead = False

        '******************************************
        'External GPS
        '******************************************
        If Emulate = False Then
            m_Comm.ClosePort()
        End If
    End Sub

    '
    '  Initialize communication channel
    '
    Sub InitializeComm()
        If Emulate = True Then

        Else

            ' A port that is already open is left alone, so the default position and init strings
            ' are sent only when it was not yet open.
            If (m_Comm.IsOpen = False) Then


                m_Comm.PortID = m_Port
                m_Comm.OpenPort()

                m_Comm.Speed = MSCommSDE.MSCommSDE.BaudValues.BPS48

                'Default field location until the GPS reports one
                m_Lat = 41.0
                m_Long = -73.0

                SendGPSInitStrings()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs on its own thread: each pass takes new text, appends it to m_strUnparsed, parses whole
    ''' sentences and then sleeps. Exceptions are swallowed so one bad read does not end the loop.
    ''' </summary>
    Sub GPSProcess()

        'I'll terminate the thread when I want to end it
        While m_Processing AndAlso Threading.Thread.CurrentThread Is m_Thread

            If CanRead Then
                Try
                    '
                    '  Read input from the communication channel
                    '
                    If Emulate Then
                        ' Takes everything fed through Input so far and empties the queue for the
                        ' next pass.
                        m_strInput = ""
                        SyncLock Me
                            m_strInput &= m_EmulateInput
                            m_EmulateInput = ""
                        End SyncLock
                        If m_strInput Is Nothing Then
                            'I have no input to emulate, fake that the buffer is amepty
                            m_CanRead = False
                        End If
                    Else
                        ' Live text is appended to the log only while Logging is set; Output hands
                        ' it out.
                        m_strInput = m_Comm.Input
                        SyncLock Me
                            If Logging Then m_LogString &= m_strInput
                        End SyncLock
                    End If

                    '
                    ' Append new input to unparsed string.  This is
                    ' necessary in case a full string has not arrived
                    ' from the GPS.
                    '
                    m_strUnparsed &= m_strInput

                    '
                    ' Parse input
                    '
                    ParseInput()

                    ' Emulated text is paced at 100 ms per pass; a live port is read every two
                    ' seconds.
                    If Emulate Then
                        'slow down so i can read it scroll by
                        Threading.Thread.Sleep(100)
                    Else
                        'Allow another string to come through
                        Threading.Thread.Sleep(2000)
                    End If
                Catch
                End Try
            End If
        End While
    End Sub

    ''' <summary>
    ''' Writes the receiver setup: ASTRAL first, then sentence logging settings, then a $PRWIINIT
    ''' start position. ParseInput calls it again whenever ASTRAL shows up in the input.
    ''' </summary>
    Sub SendGPSInitStrings()

        If Emulate = True Then
            'nada
        Else

            'Take me to the nmea 183 panel
            m_Comm.Output = "ASTRAL" & vbCr

            'Set time between data sentences and types
            m_Comm.Output = "$PRWIILOG,RMC,A,T,2,0" & vbCrLf
            m_Comm.Output = "$PRWIILOG,GSA,A,T,5,0" & vbCrLf
            m_Comm.Output = "$PRWIILOG,GSV,A,T,6,0" & vbCrLf
            m_Comm.Output = "$PRWIILOG,GGA,A,T,4,0" & vbCrLf
            m_Comm.Output = "$PRWIILOG,ZCH,V,,," & vbCrLf

            'Last known position with lat & longitude
            Dim x As String
            x = "$PRWIINIT,V,,,"
            x = x & DegToStr(m_Lat) & ",N,"
            ' West longitudes are stored negative, so negation turns the default -73 into 73 for
            ' the W field; DegToStr(73) gives "7300.0000".
            x = x & DegToStr((0 - m_Long)) & ",W,0,0,M,0,T,"
            ' Time and date come from the device clock, not the receiver.
            x = x & TimeToStr() & ","
            x = x & DateToStr() & vbCrLf

            m_Comm.Output = x

        End If

    End Sub

    Sub ParseInput()
        ' Nothing is waiting: no data has arrived since the last whole sentence.
        If m_strUnparsed.Length = 0 Then Exit Sub


        Dim strSentences() As String, strSentence As String

        'yield control to the UI thread
        Threading.Thread.Sleep(0)
        Try

            '
            ' Do not attempt to parse current input until the entire command
            ' string has arrived.  That is, do not parse anything until a
            ' carriage return is encountered.
            '
            '
            ' Split sentences into array and re-inject last (possibly incomplete)
            ' sentence.
            '
            m_strUnparsed = m_strUnparsed.Replace(vbLf, "")
            strSentences = m_strUnparsed.Split(New Char() {vbCr})
            ' The last piece, the text after the final CR or an empty string, is kept for the next
            ' pass, where the rest of its sentence joins it; only the whole sentences before it go
            ' through the loop below now.
            m_strUnparsed = strSentences(strSentences.Length - 1)
            ReDim Preserve strSentences(strSentences.Length - 2)

            '
            ' Hand each sentence to the parser for its type
            '
            For Each strSentence In strSentences

                ' Any line containing ASTRAL causes the whole setup to be sent again.
                If InStr(1, strSentence, "ASTRAL") > 0 Then
                    SendGPSInitStrings()
                End If
                ' Matches use IndexOf, so a tag anywhere in the line counts, and each test runs
                ' independently of the others.
                If strSentence.IndexOf("$GPGSV") >= 0 Then
                    ParseGSV(strSentence)
                End If
                If strSentence.IndexOf("$GPGGA") >= 0 Then
                    ParseGGA(strSentence)
                End If
                If strSentence.IndexOf("$GPRMC") >= 0 Then
                    ParseRMC(strSentence)
                End If
                If strSentence.IndexOf("$GPGLL") >= 0 Then
                    ParseGLL(strSentence)
                End If
                If strSentence.IndexOf("$GPGSA") >= 0 Then
                    ParseGSA(strSentence)
                End If
                If strSentence.IndexOf("$GPVTG") >= 0 Then
                    ParseVTG(strSentence)
                End If

            Next

        Catch ex As Exception
            Dim dum As Exception = ex
        End Try

    End Sub

    Sub ParseRMC(ByRef inrmc As String)

        Dim strBuffer() As String

        'yield control to the UI thread
        Threading.Thread.Sleep(0)
        Try
            ' Cleared while parsing and restored in Finally even when a field fails to convert.
            m_CanRead = False
            '  $GPRMC,hhmmss.ss,A,ddmm.mmmm,N,dddmm.mmmm,W,s.s,h.h,ddmmyy,d.d,W*hh
            strBuffer = inrmc.Split(New Char() {","c})
            ' Fields 9 and 1, for example 291002 and 123519.00, become "10-29-02 12:35:19 GMT"
            ' before they are parsed month first, in any culture; so are the numbers below.
            m_SatDate = Date.Parse(StrToDate(strBuffer(9)) & " " & StrToTime(strBuffer(1)) & " GMT", Globalization.CultureInfo.InvariantCulture)

            ' Field 2 is the fix status: V sets AWAITING FIX, A sets SATS OK.
            If strBuffer(2).StartsWith("V") Then
                m_Status = "AWAITING FIX"
            ElseIf strBuffer(2).StartsWith("A") Then
                m_Status = "SATS OK"
            Else
                m_Status = "NO DATA"
            End If

            ' Hemisphere fields 4 and 6 give the signs: south and west are stored negative.
            m_Lat = IIf(strBuffer(4) = "S", -1, 1) * StrToDeg(strBuffer(3))
            m_Long = IIf(strBuffer(6) = "E", 1, -1) * StrToDeg(strBuffer(5))

            ' Field 7 is scaled by 1.151, turning knots into miles per hour: 10 becomes 11.51.
            m_Speed = Single.Parse(strBuffer(7), Globalization.CultureInfo.InvariantCulture) * 1.151

            ' Holds the highest speed seen since the object was created; nothing resets it.
            m_MaxSpeed = Math.Max(m_Speed, m_MaxSpeed)

            ' Fields convert in order, so a failure stops the update part way: an empty heading
            ' keeps the old bearing while status, position and speed are already new.
            m_Bearing = CInt(Double.Parse(strBuffer(8), Globalization.CultureInfo.InvariantCulture))

        Catch ex As Exception
            Dim dum As Exception = ex
        Finally
            m_CanRead = True
        End Try

    End Sub

    Sub ParseGGA(ByRef ingga As String)

        Dim strBuffer() As String


        'yield control to the UI thread
        Threading.Thread.Sleep(0)

        Try
            m_CanRead = False
            ' $GPGGA,hhmmss.ss,ddmm.mmmm,a,ddmm.mmmm,a,x,xx,d.d,h.h,M,g.g,M,a.a,*hh<cr><lf>
            'http://www.techtoys.com.hk/tedworkshop/A2.htm
            strBuffer = ingga.Split(New Char() {","c})
            ' GGA puts latitude in field 2 and longitude in field 4, their hemispheres in fields 3
            ' and 5, read as in ParseRMC.
            m_Lat = IIf(strBuffer(3) = "S", -1, 1) * StrToDeg(strBuffer(2))
            m_Long = IIf(strBuffer(5) = "E", 1, -1) * StrToDeg(strBuffer(4))

            ' Field 9 is metres; times 39.36 inches per metre over 12 gives feet: 100 becomes 328.
            m_Alt = (Double.Parse(strBuffer(9), Globalization.CultureInfo.InvariantCulture) * 39.36 / 12)


        Catch ex As Exception
            'ignore message with length error


            Dim dummy As String = ex.Message
        Finally
            m_CanRead = True
        End Try

    End Sub

    Sub ParseGSV(ByRef ingsv As String)

        Dim strBuffer() As String
        Dim Message_Max, Message_Num, Record_Id, i As Integer
        Dim j, Sat_Prn, Sat_Elev, Sat_Azim, Sat_SNR, n_Sat As Integer


        'yield control to the UI thread
        Threading.Thread.Sleep(0)

        Try

            m_CanRead = False
            '
            ' The GSV statements are structured like this:
            '
            '  $GPGSV,2,1,08,01,40,083,46,02,17,308,41,12,07,344,39,14,22,228,45*75
            '
            '  Total number of messages of this type in this cycle
            '  Message number
            '  Total number of SVs in view
            '  SV PRN number
            '  Elevation in degrees, 90 maximum
            '  Azimuth, degrees from true north, 000 to 359
            '  SNR, 00-99 dB (null when not tracking) 
            '  Next SV ... 
            '
            ingsv = ingsv.Replace("*", ",,*")
            strBuffer = ingsv.Split(New Char() {","c})
            Message_Max = CInt(strBuffer(1))
            Message_Num = CInt(strBuffer(2))
            n_Sat = CInt(strBuffer(3))

            ' Each message carries up to four satellites in fields 4 to 7, 8 to 11, 12 to 15 and
            ' 16 to 19.
            For i = 1 To 4
                ' The "0" prefix turns an empty field, such as a missing SNR, into 0; a field past
                ' the end of the line throws and stops the loop, keeping satellites already
                ' stored.
                Sat_Prn = CInt("0" & strBuffer(0 + 4 * i))
                Sat_Elev = CInt("0" & strBuffer(1 + 4 * i))
                Sat_Azim = CInt("0" & strBuffer(2 + 4 * i))
                Sat_SNR = CInt("0" & strBuffer(3 + 4 * i))

                ' Slot index from the message number: message 2, second satellite gives 1 + 4 = 5.
                ' Message 4 reaches index 12, then overflows the array, which the Catch absorbs.
                j = i - 1 + 4 * (Message_Num - 1)
                m_Sats(j) = Sat_Prn
                m_Elev(j) = Sat_Elev
                m_Azim(j) = Sat_Azim
                m_Strength(j) = Sat_SNR

            Next

        Catch ex As Exception
            'ignore message with length error
            Dim dummy As String = ex.Message
        Finally
            m_CanRead = True
        End Try

    End Sub

    Sub ParseGLL(ByRef ingll As String)

    End Sub

    Sub ParseGSA(ByRef ingll As String)

    End Sub

    Sub ParseVTG(ByRef invtg As String)

    End Sub

    ''' <summary>
    ''' Reads ddmm.mmmm: "4124.8963" splits into 41 and 24.8963 at two digits before the point;
    ''' 24.8963 / 60 = 0.41493..., giving 41.41493....
    ''' </summary>
    Function StrToDeg(ByVal curstr As String, Optional ByVal places As Integer = 3) As Double
        Try
            Dim pointpos As Integer
            pointpos = curstr.IndexOf(".")


            'everything before the minutes is the whole degrees
            Dim cnts As String
            cnts = curstr.Substring(0, pointpos - 2)

            'the minutes start two places before the decimal point
            Dim secs As String
            secs = curstr.Substring(pointpos - 2, curstr.Length - (pointpos - 2))

            'turn minutes into degrees, read with a decimal point in any culture, and
            'combine the cnts and the converted degrees and return as double
            StrToDeg = CDbl(cnts) + Double.Parse(secs, Globalization.CultureInfo.InvariantCulture) / 60
        Catch ex As Exception
            ' No decimal point or an empty field makes Substring throw, so missing positions read
            ' as 0.
            StrToDeg = 0
        Finally

        End Try

    End Function

    'Convert a Value to Deg/Min/Sec in NMEA 183 format (ddmm.mmmm)
    Function DegToStr(ByVal degs As Double) As String

        ' Whole degrees, then the fraction as minutes: 41.5 gives "4130.0000".
        DegToStr = (Int(degs) * 100 + (degs - Int(degs)) * 60).ToString("0000.0000", Globalization.CultureInfo.InvariantCulture)

    End Function

    'input "hhmmss.ss", output "hh:mm:ss"
    Function StrToTime(ByVal strtime As String) As String

        'take hhmmss and stick colons in there
        Try
            ' "123519.00" becomes "12:3519.00", then "12:35:19.00", then "12:35:19"; input shorter
            ' than six digits makes Substring throw and yields 00:00:00.
            strtime = strtime.Insert(2, ":")
            strtime = strtime.Insert(5, ":")
            'get rid of any hanging microseconds
            strtime = strtime.Substring(0, 8)

        Catch ex As Exception
            strtime = "00:00:00"
        Finally

        End Try

        Return strtime
    End Function

    'input "ddmmyy", output "mm-dd-yy"
    Function StrToDate(ByVal strdate As String) As String

        'given: 291002
        'return: 10-29-02
        Try
            ' Fewer than six characters makes Substring throw, giving 01-01-01.
            StrToDate = strdate.Substring(2, 2) & "-" & strdate.Substring(0, 2) & "-" & strdate.Substring(4, 2)

        Catch ex As Exception
            StrToDate = "01-01-01"
        End Try

    End Function


    Function TimeToStr() As String
        ' 24-hour UTC clock digits without separators, the hhmmss layout of NMEA time fields.
        TimeToStr = Format(Now.ToUniversalTime(), "HHmmss")
    End Function
    Function DateToStr() As String
        ' Day first, the same ddmmyy order StrToDate expects in RMC sentences, in UTC.
        DateToStr = Format(Now.ToUniversalTime(), "ddMMyy")
    End Function

End Class
