Option Strict On
Option Explicit On 
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Text


''' <summary>
''' Wraps one serial port handle. OpenPort creates the handle, the Speed setter pushes settings
''' through UpdateCommState, Output writes, Input reads, and ClosePort releases the handle. Settings
''' chosen before opening are only stored.
''' </summary>
Public Class MSCommSDE

    Private Declare Function CreateFile Lib "coredll.dll" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer

    Private Declare Function GetCommState Lib "coredll.dll" (ByVal hCommDev As Integer, ByRef lpDCB As DCB) As Integer
    Private Declare Function SetCommState Lib "coredll.dll" (ByVal hCommDev As Integer, ByRef lpDCB As DCB) As Integer
    Private Declare Function CloseHandle Lib "coredll.dll" (ByVal hObject As Integer) As Integer
    ''' <summary>
    ''' lpOverlapped is passed as 0, so reads are plain blocking calls bounded by the port timeouts.
    ''' </summary>
    Private Declare Function ReadFile Lib "coredll.dll" (ByVal hFile As Integer, ByVal Buffer() As Byte, ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByRef lpOverlapped As Integer) As Integer

    ''' <summary>
    ''' Returns Boolean, so Output turns the result into a number with CInt: True becomes -1 and
    ''' False becomes 0.
    ''' </summary>
    Private Declare Function WriteFile Lib "coredll.dll" (ByVal hFile As Integer, ByVal Buffer() As Byte, ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As Integer) As Boolean

    Private Declare Function EscapeCommFunction Lib "coredll.dll" (ByVal nCid As Integer, ByVal nFunc As Integer) As Integer

    Private Declare Function GetLastError Lib "coredll.dll" () As Integer
    Private Declare Function ClearCommBreak Lib "coredll.dll" (ByVal hFile As Integer) As Integer
    Private Declare Function ClearCommError Lib "coredll.dll" (ByVal hFile As Integer, ByRef lpErrors As Integer, ByRef lpStat As Integer) As Integer

    Private Declare Function SetCommMask Lib "coredll.dll" (ByVal hFile As Integer, ByVal dwEvtMask As Integer) As Integer
    Private Declare Function WaitCommEvent Lib "coredll.dll" (ByVal hFile As Integer, ByVal lpEvtMask As Integer, ByVal lpOverlapped As Integer) As Integer

    Private Declare Function GetCommTimeouts Lib "coredll.dll" (ByVal hFile As Integer, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean
    Private Declare Function SetCommTimeouts Lib "coredll.dll" (ByVal hFile As Integer, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean

#Region "Declerations, Enums, Properties, aanvullende Constans"

    Private Const EV_RXCHAR As Integer = 1
    Private Const EV_RXFLAG As Integer = 2

    ''' <summary>
    ''' Passed to CreateFile so that only an existing port device is opened and nothing is created.
    ''' </summary>
    Private Const OPEN_EXISTING As Integer = 3

    ''' <summary>
    ''' Each member's value is the bit rate itself, so UpdateCommState can copy it straight into
    ''' DCB.BaudRate; for example, BPS96 gives 9600.
    ''' </summary>
    Public Enum BaudValues
        BPS24 = 2400
        BPS48 = 4800
        BPS96 = 9600
        BPS144 = 14400
        BPS192 = 19200
        BPS288 = 28800
    End Enum

    ''' <summary>
    ''' Stays 0 until OpenPort runs and becomes -1 after a failure or ClosePort; IsOpen treats both
    ''' values as closed.
    ''' </summary>
    Private m_HComm As Long
    Private m_Port As Integer

    Private m_BPS As BaudValues
    Private m_DTRControl As DTRControlValues
    Private m_RTSControl As RTSControlValues
    Private m_Parity As ParityValues
    Private m_StopBits As StopBitValues
    Private m_Timeout As Integer
    Private m_NumRead As Integer
    ''' <summary>
    ''' GetCommState fills this first, so fields the class never sets keep the driver's current
    ''' values when it is written back.
    ''' </summary>
    Structure DCB
        Public DCBlength As Integer
        Public BaudRate As Integer
        ' The flags are bits of one word, as the driver reads them: fBinary, fParity, fOutxCtsFlow,
        ' fOutxDsrFlow, fDtrControl (two bits from bit 4), fDsrSensitivity, fTXContinueOnXoff,
        ' fOutX, fInX, fErrorChar, fNull, fRtsControl (two bits from bit 12), fAbortOnError.
        Public fBits As Integer
        Public wReserved As Short
        Public XonLim As Short
        Public XoffLim As Short
        Public ByteSize As Byte
        Public Parity As Byte
        Public StopBits As Byte
        ' One-byte characters.
        Public XonChar As Byte
        Public XoffChar As Byte
        Public ErrorChar As Byte
        Public EofChar As Byte
        Public EvtChar As Byte
        Public wReserved1 As Short
    End Structure

    Public Structure COMMTIMEOUTS
        Public ReadIntervalTimeout As Integer
        Public ReadTotalTimeoutMultiplier As Integer
        Public ReadTotalTimeoutConstant As Integer
        Public WriteTotalTimeoutMultiplier As Integer
        Public WriteTotalTimeoutConstant As Integer
    End Structure

    ''' <summary>
    ''' Stays Nothing until OpenPort allocates it, so BufferSize and Input depend on OpenPort having
    ''' been called.
    ''' </summary>
    Private m_InBuff() As Byte

    Public Enum DTRControlValues

        DTR_CONTROL_DISABLE = &H0 ' disables the DTR line when device is opened and leaves it disabled. 

        DTR_CONTROL_ENABLE = &H1 ' enables the DTR line when device is opened and leaves it on. 

        DTR_CONTROL_HANDSHAKE = &H2 ' enables DTR handshaking. If handshaking is enabled, it is an 
        ' error for the application to adjust the line by using the EscapeCommFunction function. 

    End Enum

    Public Enum RTSControlValues

        RTS_CONTROL_DISABLE = &H0 ' disables the RTS line when device is opened and leaves it disabled. 

        RTS_CONTROL_ENABLE = &H1 ' enables the RTS line when device is opened and leaves it on. 

        RTS_CONTROL_HANDSHAKE = &H2 ' enables RTS handshaking. The driver raises the RTS line when the 
        ' "type-ahead" (input) buffer is less than one-half full and lowers 
        ' the RTS line when the buffer is more than three-quarters full. If 
        ' handshaking is enabled, it is an error for the application to 
        ' adjust the line by using the EscapeCommFunction function. 
        RTS_CONTROL_TOGGLE = &H3 ' specifies that the RTS line will be high if bytes are available 
        ' for transmission. After all buffered bytes have been sent, the RTS  
        ' line will be low. 
    End Enum

    Public Enum StopBitValues

        ONESTOPBIT = 0 ' 1 stop bit. 

        ONE5STOPBITS = 1 ' 1.5 stop bits. 

        TWOSTOPBITS = 2 ' 2 stop bits. 

    End Enum

    Public Enum ParityValues

        NOPARITY = 0 ' No parity. 

        ODDPARITY = 1 ' Odd parity. 

        EVENPARITY = 2 ' Even parity. 

        MARKPARITY = 3 ' Mark parity. 

        SPACEPARITY = 4 ' Space parity. 
    End Enum

    Public Enum CommEscapeValues

        SETXOFF = 1

        SETXON = 2

        SETRTS = 3

        CLRRTS = 4

        SETDTR = 5

        CLRDTR = 6

        RESETDEV = 7

        SETBREAK = 8

        CLRBREAK = 9

    End Enum

#End Region


    'Default instelling
    Sub New()

        m_Parity = ParityValues.NOPARITY
        ' One stop bit, as the 8 data bits take; written into DCB.StopBits only when Speed is later
        ' set on an open port.
        m_StopBits = StopBitValues.ONESTOPBIT
        m_BPS = BaudValues.BPS48

        m_RTSControl = RTSControlValues.RTS_CONTROL_ENABLE
        m_DTRControl = DTRControlValues.DTR_CONTROL_ENABLE
        ' Goes through the property rather than the field, so the setter also calls the timeout
        ' functions with the handle, which is still 0 at this point.
        Timeout = 20
        m_Port = 1

    End Sub


    Protected Sub Dispose(ByVal disposing As Boolean)

    End Sub

    ' Handle voor het geopende bestand. Kan gewijzigd worden via ClosePort on OpenPort methods.

    Public ReadOnly Property HComm() As Long
        Get
            Return (m_HComm)
        End Get
    End Property

    ' Grootte van de data buffer die gebruikt wordt bij het versturen van data.

    Public Property BufferSize() As Integer
        Get
            Return m_InBuff.Length
        End Get

        Set(ByVal Value As Integer)
            ' ReDim sets the upper bound, not the length: BufferSize = 500 makes the getter return
            ' 501. Preserve keeps the existing bytes up to the new size.
            ReDim Preserve m_InBuff(Value)
        End Set
    End Property

    ' De wachttijd nadat de Com poort geprobeerd is te openen.

    Public Property Timeout() As Integer
        Get
            Return (m_Timeout)
        End Get

        Set(ByVal Value As Integer)
            ' Structure voor Time out naar INT veranderen
            Dim tmr As COMMTIMEOUTS

            ' Reads the current timeouts first so that only the read timeouts change: a read waits
            ' at most Value ms in all, so it returns when no data comes. The value is also kept in
            ' m_Timeout whatever the calls return, and OpenPort applies it to the new handle.
            GetCommTimeouts(CInt(m_HComm), tmr)
            tmr.ReadIntervalTimeout = Value
            tmr.ReadTotalTimeoutMultiplier = 0
            tmr.ReadTotalTimeoutConstant = Value
            SetCommTimeouts(CInt(m_HComm), tmr)

            m_Timeout = Value

        End Set

    End Property

    ' Het te gebruiken Comport nummer (1-4). 
    ' OP DE HP WERKT DIT NIET Moet 16
    ' In gevallen met meerdere COM poorten voordat de poort geopend wordt.
    Public Property PortID() As Integer
        Get
            Return m_Port
        End Get

        Set(ByVal Value As Integer)
            m_Port = Value
        End Set

    End Property


    ' De gewenste snelheid van de verbinding. Kan net als TimeOut en PortID tijdens bedrijf gewijzigd worden.
    Public Property Speed() As BaudValues
        Get
            Return m_BPS
        End Get

        Set(ByVal Value As BaudValues)
            m_BPS = Value
            ' When the port is closed, only m_BPS changes; OpenPort does not apply it, so Speed
            ' must be set again after opening for the rate to take effect.
            If IsOpen Then
                UpdateCommState()
            End If
        End Set
    End Property

    ' Proberen om de Com poort te openen. Nul betekent succes, elke andere waarde wilt zeggen dat dit niet gelukt is.
    Function OpenPort() As Integer
        ' The device name is built from the port number, so port 2 gives "COM2:". A share mode of
        ' 0 requests exclusive access. An exception sets the handle to -1, and the Finally block
        ' allocates a 1001-byte input buffer (bounds 0 to 1000) whether or not the open succeeded.
        Try

            ' Openen van een bestand om met de Com poort om te gaan.
            m_HComm = CreateFile("COM" & CStr(m_Port) & ":", &HC0000000, 0, 0, OPEN_EXISTING, 0, 0)
            Timeout = m_Timeout

        Catch
            ' Bij een error nul teruggeven. Een kleine hoeveelheid tijd geven om zeker te weten dat alle handels opdrachten gelezen zijn.
            m_HComm = -1
        Finally
            ' Lets the form process pending messages before the method returns.
            Application.DoEvents()
            ' Geheugen toewijzen voor binnenkomende data.
            m_InBuff = New Byte(1000) {}
        End Try

        ' Het resultaat teruggeven. Een getal vanaf nul betekent succes, -1 een fout.
        OpenPort = CInt(m_HComm)
    End Function


    ' Het afsluiten van de Com poort en het opruimen van de verstuurd data in de buffer.
    Sub ClosePort()
        ' The handle is set to -1 in Finally, so IsOpen reports closed even if clearing or closing
        ' throws.
        Try
            ' Wissen van eventuele fouten die bij het verzenden van data optreden.
            ClearError()

            ' Sluiten van de geopende Com poort.
            CloseHandle(CInt(m_HComm))

        Finally
            ' Geen open Com poort.
            m_HComm = -1
        End Try
    End Sub

    ' Is een poort open of niet
    Public ReadOnly Property IsOpen() As Boolean
        Get
            If m_HComm = -1 Or m_HComm = 0 Then
                IsOpen = False
            Else
                IsOpen = True
            End If
        End Get

    End Property

    ' Het aantal bytes dat met de meest recente "uitvoer" procedure werd verzonden naar de Com poort.

    Public ReadOnly Property BytesSent() As Integer
        Get
            ' Holds the count that WriteFile reported for the most recent Output assignment;
            ' Output resets it to 0 first.
            Return m_NumRead
        End Get
    End Property

    ' Een string van data naar de Com poort versturen.
    Private rc As Long

    ''' <summary>
    ''' StrtoBA returns a buffer two bytes longer than the string, but only Value.Length bytes are
    ''' written. For "AB" plus CR LF, the buffer holds 6 bytes and 4 are sent.
    ''' </summary>
    Public WriteOnly Property Output() As String

        Set(ByVal Value As String)

            ' Reset het aantal verstuurde bytes.
            m_NumRead = 0

            ' Verstuur de tekenreeks naar de Com poort via het "Write" bestand. De rc variable zal nul zijn bij een verkeerde opdracht.
            If IsOpen Then
                rc = CInt(WriteFile(CInt(HComm), StrtoBA(Value), Value.Length, m_NumRead, 0))
                If rc = 0 Then
                    rc = 0
                End If
            End If

        End Set
    End Property


    Public strInBuf As String

    ' Reset het aantal gelezen characters

    Private NumRead As Integer
    ''' <summary>
    ''' Guards against re-entry: the DoEvents call inside Input lets a timer tick or click call
    ''' Input again during a read, and that nested call returns Nothing.
    ''' </summary>
    Private bReading As Boolean

    Public ReadOnly Property Input() As String
        Get

            ' maak correctie als we reeds aan het lezen zijn
            If bReading = True Then Return Nothing

            ' Errors are swallowed, and the Finally block always clears the reading flag, so one
            ' failed read does not block later reads.
            Try
                If IsOpen Then
                    ' sluiten buffer leeg
                    bReading = True

                    ' Reset aantal gelezen characters
                    NumRead = 0

                    ' vraag het Com poort bestand om data in de "m_InBuff" buffer te zetten.
                    rc = ReadFile(CInt(m_HComm), m_InBuff, m_InBuff.Length, NumRead, 0)
                    ' Processes pending UI messages after the blocking read, which is why the
                    ' bReading guard is needed.
                    System.Windows.Forms.Application.DoEvents()

                    ' Als we bij het lezen een fout constateren, call dump error en escape, anders geven we de tekens in de buffer zonder terminals terug.
                    If rc = 0 Then
                        ' On a failed read the error is cleared and the property falls through to
                        ' return Nothing.
                        DumpError()
                    Else

                        Dim tmp As String
                        ' Only the NumRead bytes read are returned. The buffer is then zeroed so
                        ' that the next call does not return stale data.
                        tmp = BAtoStr(m_InBuff).Substring(0, NumRead)
                        Array.Clear(m_InBuff, 0, m_InBuff.Length)
                        bReading = False
                        Return tmp
                    End If
                    bReading = False
                End If
            Catch
                ' Error
            Finally
                bReading = False
            End Try
            Return Nothing
        End Get
    End Property


    ' Laats de meest recent geconstateerde fout
    Public ReadOnly Property LastError() As Integer
        Get
            ' Calls GetLastError each time the property is read, so it reflects the latest native
            ' call made on this thread.
            LastError = GetLastError()
        End Get
    End Property

    ' Wis de Com fout als er iets verkeerd is gegaan
    Sub ClearError()
        Dim rc As Integer
        Dim stat As Integer
        ' The error flags and status are read into locals and discarded; the call serves only to
        ' clear the port's error state so that I/O can continue.
        ClearCommError(CInt(m_HComm), rc, stat)
    End Sub

#Region "Private Helper Functions Start hier"
    ' Hydrateer het comm bestand, en stel de gewenste Parity,StopBits,Speed,RTSControl,DTRControl waarden in
    Private Sub UpdateCommState()
        ' Read, modify, write: the current DCB is fetched, five fields are overwritten from the
        ' stored settings, and the result is written back. DTR and RTS are then raised explicitly.
        ' Each failed step goes to DumpError, and exceptions are swallowed.
        Dim posdcb As DCB
        Try
            ' The only caller is the Speed setter, so the parity, stop bit, DTR and RTS values
            ' reach the driver only at that point.
            rc = GetCommState(CInt(m_HComm), posdcb)
            posdcb.BaudRate = m_BPS
            posdcb.fBits = (posdcb.fBits And Not &H3030) Or (CInt(m_DTRControl) << 4) Or (CInt(m_RTSControl) << 12)
            posdcb.Parity = CByte(m_Parity)
            posdcb.StopBits = CByte(m_StopBits)
            rc = SetCommState(CInt(m_HComm), posdcb)
            If rc = 0 Then DumpError()
            rc = EscapeCommFunction(CInt(m_HComm), CommEscapeValues.SETDTR)
            If rc = 0 Then DumpError()
            rc = EscapeCommFunction(CInt(m_HComm), CommEscapeValues.SETRTS)
            If rc = 0 Then DumpError()
        Catch
        End Try

    End Sub

    ' Controleer namens de Com poort verstuurd data op fouten, dump error stuurt de gevonden fout naar de applicatie
    ' en wist deze na het verzenden 
    Sub DumpError()
        Dim rc As Integer
        ' The error code is fetched into a local and dropped; the only lasting effect is the
        ' ClearError call.
        rc = GetLastError()
        ClearError()
    End Sub

    Function BAtoStr(ByVal BA() As Byte) As String
        Dim ASCII As New System.Text.ASCIIEncoding
        Dim s As String
        ' ASCIIEncoding maps bytes above 127 to '?', and zero bytes become NUL characters in the
        ' string.
        s = ASCII.GetString(BA, 0, BA.Length)
        Return (s)
    End Function

    Function StrtoBA(ByVal Strg As String) As Byte()
        Dim i As Integer
        Dim Buff() As Byte
        ' The upper bound is Length + 1, so the array has two more elements than the string; those
        ' trailing bytes stay 0.
        ReDim Buff(Strg.Length + 1)

        For i = 0 To Strg.Length - 1
            ' Asc returns the character's code, and CByte throws if that code does not fit in a
            ' byte.
            Buff(i) = CByte(Asc(Strg(i)))
        Next
        Return (Buff)
    End Function

#End Region

End Class
