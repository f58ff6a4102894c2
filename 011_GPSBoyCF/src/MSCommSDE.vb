''' <summary>
''' Wraps the Windows CE serial-port API in coredll.dll. OpenPort gets a handle with CreateFile and
''' allocates the receive buffer. Speed and Timeout push settings to the open handle through the
''' comm-state and comm-timeout calls. Output turns a string into bytes for WriteFile, and Input
''' reads into the shared buffer and decodes it as ASCII, with bReading blocking nested reads.
''' OpenPort must run before Input, because it allocates m_InBuff. ClosePort clears errors, closes
''' the handle and sets m_HComm back to -1.
''' </summary>
Public Class MSCommSDE

#Region " Windows Form Designer generated code "

    Public Sub New()
        ' Defaults are COM1 at 4800 baud with DTR and RTS enabled; parity and stop bits come from
        ' the field initializers.
        m_BPS = BaudValues.BPS48
        m_RTSControl = RTSControlValues.RTS_CONTROL_ENABLE
        m_DTRControl = DTRControlValues.DTR_CONTROL_ENABLE
        ' Assigned through the property, so the setter's timeout calls run with m_HComm still at
        ' its initial 0; m_Timeout ends as 20 either way.
        Timeout = 20
        m_Port = 1
    End Sub

    Protected Overloads Sub Dispose(ByVal disposing As Boolean)


    End Sub

#End Region

#Region " Constants, variables "

    ''' <summary>
    ''' Each value is the bit rate itself, so UpdateCommState copies it straight into DCB.BaudRate:
    ''' BPS48 gives 4800.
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
    ''' The ordinals 0, 1 and 2 are the Win32 DCB StopBits codes for one, one-and-a-half and two
    ''' stop bits.
    ''' </summary>
    Public Enum StopBitValues
        ONESTOPBIT
        ONE5STOPBITS
        TWOSTOPBITS
    End Enum

    ''' <summary>
    ''' The ordinals 0 to 4 are the Win32 DCB Parity codes, in the same order.
    ''' </summary>
    Public Enum ParityValues
        NOPARITY
        ODDPARITY
        EVENPARITY
        MARKPARITY
        SPACEPARITY
    End Enum

    ''' <summary>
    ''' The ordinals 0 to 2 are the values the DCB fDtrControl field takes.
    ''' </summary>
    Public Enum DTRControlValues
        DTR_CONTROL_DISABLE
        DTR_CONTROL_ENABLE
        DTR_CONTROL_HANDSHAKE
    End Enum

    ''' <summary>
    ''' The ordinals 0 to 3 are the values the DCB fRtsControl field takes.
    ''' </summary>
    Public Enum RTSControlValues
        RTS_CONTROL_DISABLE
        RTS_CONTROL_ENABLE
        RTS_CONTROL_HANDSHAKE
        RTS_CONTROL_TOGGLE
    End Enum

    ''' <summary>
    ''' The values 1 to 9 are the EscapeCommFunction codes; UpdateCommState sends SETDTR (5) and
    ''' SETRTS (3).
    ''' </summary>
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

    Private Const EV_RXCHAR = &H1
    Private Const EV_RXFLAG = &H2
    ''' <summary>
    ''' With this disposition CreateFile fails instead of creating anything when no such device
    ''' exists.
    ''' </summary>
    Private Const OPEN_EXISTING = 3

    ''' <summary>
    ''' Holds 0 before the first open and -1 after a failed open or any close; IsOpen treats both as
    ''' closed.
    ''' </summary>
    Private m_HComm As Long     'Handle to Opened COM port
    Private m_Port As Integer   ' COM Port ID
    Private m_BPS As BaudValues     'Baud Rate
    Private m_DTRControl As DTRControlValues
    Private m_RTSControl As RTSControlValues
    Private m_Parity As ParityValues = ParityValues.NOPARITY
    Private m_StopBits As StopBitValues = StopBitValues.ONESTOPBIT
    Private m_Timeout As Integer    'Error checking timeout
    ''' <summary>
    ''' Receives the number of bytes WriteFile wrote, which BytesSent reports.
    ''' </summary>
    Private m_NumRead As Integer
    ''' <summary>
    ''' OpenPort allocates it; Input reads into it and zeroes it after each successful read.
    ''' </summary>
    Private m_InBuff() As Byte      'Recieve Buffer
    Public strInBuf As String

    Private NumRead As Long
    ''' <summary>
    ''' Shared by every API call in the class, so each call overwrites the previous result.
    ''' </summary>
    Private rc As Long              'Return Codes
    ''' <summary>
    ''' Set only while Input is inside ReadFile; a second Input call made during that time gets
    ''' Nothing.
    ''' </summary>
    Private bReading As Boolean     'Ensures nested read calls dont occur

    '*****************************************************************
    ' Data structures
    Public Structure DCB
        ''' <summary>
        ''' Passed ByRef to GetCommState and SetCommState; this class writes only BaudRate,
        ''' fDtrControl, fRtsControl, Parity and StopBits. The flags are bits of fBits, as the
        ''' driver reads them: fBinary, fParity, fOutxCtsFlow, fOutxDsrFlow, fDtrControl (two bits
        ''' from bit 4), fDsrSensitivity, fTXContinueOnXoff, fOutX, fInX, fErrorChar, fNull,
        ''' fRtsControl (two bits from bit 12), fAbortOnError.
        ''' </summary>
        Dim DCBlength, BaudRate, fBits As Integer
        Dim wReserved As Short
        Dim XonLim, XoffLim As Short
        Dim ByteSize, Parity, StopBits As Byte
        Dim XonChar, XoffChar, ErrorChar, _
            EofChar, EvtChar As Byte
        Dim wReserved1 As Short
    End Structure

    ''' <summary>
    ''' Timeouts in milliseconds. The Timeout property changes only ReadIntervalTimeout and keeps
    ''' the other four as GetCommTimeouts reported them.
    ''' </summary>
    Structure COMMTIMEOUTS
        Dim ReadIntervalTimeout As Integer
        Dim ReadTotalTimeoutMultiplier As Integer
        Dim ReadTotalTimeoutConstant As Integer
        Dim WriteTotalTimeoutMultiplier As Integer
        Dim WriteTotalTimeoutConstant As Integer
    End Structure
    '*****************************************************************
    'declare all of the required API functions

    Private Declare Function CreateFile Lib "coredll.dll" Alias "CreateFile" _
        (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, _
        ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, _
        ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, _
        ByVal hTemplateFile As Integer) As Integer

    ''' <summary>
    ''' For the calls checked in this class, a zero return means failure, and GetLastError then
    ''' gives the reason.
    ''' </summary>
    Private Declare Function GetCommState Lib "coredll.dll" Alias "GetCommState" _
        (ByVal hCommDev As Integer, ByRef lpDCB As DCB) As Integer
    Private Declare Function SetCommState Lib "coredll.dll" Alias "SetCommState" _
        (ByVal hCommDev As Integer, ByRef lpDCB As DCB) As Integer
    Private Declare Function CloseHandle Lib "coredll.dll" Alias "CloseHandle" _
        (ByVal hObject As Integer) As Integer
    Private Declare Function ReadFile Lib "coredll.dll" Alias "ReadFile" _
        (ByVal hFile As Integer, ByVal Buffer() As Byte, ByVal _
        nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, _
        ByRef lpOverlapped As Integer) As Integer
    Private Declare Function WriteFile Lib "coredll.dll" Alias "WriteFile" _
        (ByVal hFile As Integer, ByVal Buffer() As Byte, ByVal _
        nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As _
        Integer, ByVal lpOverlapped As Integer) As Boolean
    Private Declare Function EscapeCommFunction Lib "coredll.dll" Alias _
        "EscapeCommFunction" (ByVal nCid As Integer, ByVal nFunc As Integer) As Integer
    Private Declare Function GetLastError Lib "coredll.dll" Alias "GetLastError" () As Integer
    Private Declare Function ClearCommBreak Lib "coredll.dll" Alias "ClearCommBreak" _
        (ByVal hFile As Integer) As Integer
    Private Declare Function ClearCommError Lib "coredll.dll" Alias "ClearCommError" _
        (ByVal hFile As Integer, ByRef lpErrors As Integer, ByRef lpStat As Integer) As Integer
    Private Declare Function SetCommMask Lib "coredll.dll" Alias "SetCommMask" _
        (ByVal hFile As Integer, ByVal dwEvtMask As Integer) As Integer
    Private Declare Function WaitCommEvent Lib "coredll.dll" Alias _
        "WaitCommEvent" (ByVal hFile As Integer, ByVal lpEvtMask As Integer, _
         ByVal lpOverlapped As Integer) As Integer
    Private Declare Function GetCommTimeouts Lib "coredll.dll" Alias _
        "GetCommTimeouts" (ByVal hFile As Integer, _
        ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean
    Private Declare Function SetCommTimeouts Lib "coredll.dll" Alias _
        "SetCommTimeouts" (ByVal hFile As Integer, _
        ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean

#End Region

#Region " Public Properties "

    Public ReadOnly Property HComm() As Long
        Get
            'Handle to COM port - used by other functions to write to port
            Return m_HComm
        End Get
    End Property

    ''' <summary>
    ''' ReDim takes an upper bound, so setting 100 yields 101 elements and the getter then returns
    ''' 101; Preserve keeps existing bytes.
    ''' </summary>
    Public Property BufferSize() As Integer

        Get
            'How big is the read buffer?
            Return m_InBuff.Length

        End Get

        Set(ByVal Value As Integer)
            'Set the size of the buffer
            ReDim Preserve m_InBuff(Value)
        End Set

    End Property

    Public Property Timeout() As Integer
        Get
            Return m_Timeout
        End Get
        Set(ByVal Value As Integer)
            ' Set the timeout in milliseconds
            Dim tout As New COMMTIMEOUTS

            'First, get the current timeouts
            GetCommTimeouts(m_HComm, tout)

            'Change the Read Interval Timeout value and save
            tout.ReadIntervalTimeout = Value
            ' Written back with the other four fields unchanged, so only the gap allowed between
            ' received bytes changes.
            SetCommTimeouts(m_HComm, tout)

            m_Timeout = Value
        End Set
    End Property

    Public Property PortID() As Integer
        Get
            'Which COM port has been selected?
            Return m_Port
        End Get
        Set(ByVal Value As Integer)
            'Set the COM port
            m_Port = Value
        End Set
    End Property

    Public Property Speed() As BaudValues
        Get
            'What is the current baud/data rate?
            Return m_BPS
        End Get
        Set(ByVal Value As BaudValues)
            'Set the baud rate
            m_BPS = Value
            ' While the port is closed, only the field changes.
            If Me.IsOpen Then
                ' If the port is open, we can change the baud rate on the fly
                UpdateCommState()
            End If
        End Set
    End Property

#End Region

    ' All of these routines are called from the MSCOMM object that
    ' would be seen from Visual Basic

#Region " Public Methods "

    Public Function OpenPort() As Integer
        ' Opens "COM" & m_Port & ":" (COM1: for port 1) with read and write access and share mode
        ' 0. A failed open returns -1, and an exception also leaves -1; IsOpen reports both as
        ' closed.
        Try
            'This Function returns a handle to the requested COM port
            m_HComm = CreateFile("COM" & m_Port & ":", &HC0000000, 0, 0, OPEN_EXISTING, 0, 0) 'get handle to comm port
        Catch
            ' Simply return an 'invalid handle' value on error
            m_HComm = -1
        Finally
            Application.DoEvents()
            ' Runs in Finally, so the 1001-byte buffer (upper bound 1000) exists even when the
            ' open failed, and any earlier contents are discarded.
            ReDim m_InBuff(1000)
        End Try
        Return m_HComm

    End Function

    ''' <summary>
    ''' Errors are cleared while the handle is still valid. Finally sets -1 even if CloseHandle
    ''' throws, so IsOpen turns False.
    ''' </summary>
    Public Sub ClosePort()
        Try
            'Clear any errors on the port
            ClearError()
            'This routine closes the port
            CloseHandle(m_HComm)

        Finally
            'reset the handle value
            m_HComm = -1
        End Try
    End Sub

    Public ReadOnly Property IsOpen() As Boolean
        Get
            ' Returns true if port appears to be open
            If m_HComm = -1 Or m_HComm = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property BytesSent() As Integer
        Get
            'Return the number of bytes sent (approx)
            Return m_NumRead
        End Get
    End Property

    ''' <summary>
    ''' Sends Value.Length bytes, so StrtoBA's two trailing zero bytes are never written. m_NumRead
    ''' is reset first, so BytesSent reads 0 when the port is closed.
    ''' </summary>
    Public WriteOnly Property Output() As String
        Set(ByVal Value As String)
            m_NumRead = 0
            If Me.IsOpen Then
                'If the port is not open, there's no point in
                ' trying to write to it
                rc = WriteFile(HComm, StrtoBA(Value), Value.Length, _
                    m_NumRead, 0)
                If rc = 0 Then
                    rc = 0
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property Input() As String
        'Get the read buffer
        Get
            If bReading Then
                'Only one caller at a time!
                Return Nothing
            Else
                Try
                    If Me.IsOpen Then

                        'We will attempt to read what is currently on the COM
                        ' port's receive buffer
                        bReading = True         'set reading flag to prevent nested calls
                        NumRead = 0
                        ' Asks for up to the full buffer length; NumRead receives how many bytes
                        ' actually arrived.
                        rc = ReadFile(m_HComm, m_InBuff, m_InBuff.Length, NumRead, 0)
                        Application.DoEvents()
                        If rc = 0 Then
                            DumpError()
                        Else
                            ' Only the NumRead bytes that arrived are returned.
                            Dim strTemp As String = BAtoStr(m_InBuff).Substring(0, NumRead)
                            'Clear the buffer
                            Array.Clear(m_InBuff, 0, m_InBuff.Length)
                            bReading = False    'We can now read from the port
                            Return strTemp
                        End If

                        bReading = False
                    End If
                Catch
                    'For any error, return nothing
                Finally
                    ' Runs on every path, including exceptions, so a failed read never leaves
                    ' further reads blocked.
                    bReading = False
                End Try
                ' Reached when the port is closed, ReadFile failed or an exception occurred.
                Return Nothing
            End If

        End Get
    End Property

    Public ReadOnly Property LastError() As Integer
        Get
            ' Calls GetLastError afresh on each read of the property, so the value reflects
            ' whatever API call ran last.
            Return GetLastError()
        End Get
    End Property

    Public Sub ClearError()

        Dim lpErrors As Integer
        Dim lpStat As Integer

        ' The error flags and status ClearCommError returns are discarded; the call only resets
        ' the port's error state.
        ClearCommError(m_HComm, lpErrors, lpStat)
    End Sub

#End Region

#Region " Private routines "

    Private Sub UpdateCommState()

        Dim lpDCB As New DCB

        Try

            ' Update the communication state, but only if the port
            ' is open.

            'First - get the current state
            rc = GetCommState(Me.m_HComm, lpDCB)

            'And reset it to user's input
            lpDCB.BaudRate = m_BPS
            lpDCB.fBits = (lpDCB.fBits And Not &H3030) Or (m_DTRControl << 4) Or (m_RTSControl << 12)
            lpDCB.Parity = m_Parity
            ' With the default ONESTOPBIT this writes 0, one stop bit.
            lpDCB.StopBits = m_StopBits
            rc = SetCommState(Me.HComm(), lpDCB)
            If rc = 0 Then
                DumpError()
            End If

            'Set DTR
            rc = EscapeCommFunction(Me.HComm(), CommEscapeValues.SETDTR)
            ' After the state is applied, DTR and then RTS are raised explicitly, and each failure
            ' is logged through DumpError.
            If rc = 0 Then
                DumpError()
            End If

            'Set RTS
            rc = EscapeCommFunction(Me.HComm(), CommEscapeValues.SETRTS)
            If rc = 0 Then
                DumpError()
            End If
        Catch
            'Do nothing
        End Try
    End Sub

    Public Sub DumpError()

        'We could eventually figure out what to do in the event of a 
        ' communication error
        Dim iError As Integer

        ' The code is read before ClearError so that ClearCommError cannot overwrite it;
        ' ClearError then resets the port's error state.
        iError = GetLastError()

        'Reset the error
        ClearError()

    End Sub

    Public Function BAtoStr(ByVal BA() As Byte) As String

        'BAtoStr returns a String extracted from the 0 indexed byte array
        'provided in the argument
        Dim strTemp As New System.Text.ASCIIEncoding
        ' ASCIIEncoding maps each byte to one character, with bytes above 127 becoming "?", so the
        ' string length equals the array length.
        Dim strResult As String = strTemp.GetString(BA, 0, BA.Length)
        Return strResult

    End Function

    Public Function StrtoBA(ByVal Strg As String) As Byte()

        'StrtoBA creates a byte array out of the string argument
        'the byte array is zero indexed
        'byte() ReturnValue.Length = Length of this string
        Dim i As Integer
        ' Declared with upper bound Length + 1, so "AB" yields {65, 66, 0, 0}: two characters
        ' followed by two zero bytes.
        Dim ba(Strg.Length + 1) As Byte
        For i = 0 To Strg.Length - 1
            ' Stores each character's Asc code as one byte.
            ba(i) = Asc(Strg.Chars(i))
        Next    'next i
        Return ba
    End Function

#End Region

End Class
