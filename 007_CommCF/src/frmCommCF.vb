Option Explicit On 
Option Strict On

Imports System.Windows.Forms

Public Class frmCommCF

    ''' <summary>
    ''' Created in the Load handler, so every other handler relies on Load having run first; they
    ''' test IsOpen, not Nothing.
    ''' </summary>
    Private com As MSCommSDE

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New frmCommCF)
    End Sub

    Private Sub frmCommCF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Create a new MSCommSDE object; COM1 is chosen until another port is.
        com = New MSCommSDE
        Me.cmbCOM.SelectedIndex = 0
    End Sub

    Private Sub btnOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpen.Click

        ' If the port is already open, then don't do anything.
        If com.IsOpen Then Exit Sub

        ' Set the port and timeout.
        com.PortID = Me.cmbCOM.SelectedIndex + 1
        com.Timeout = 1000

        ' Open the port, get the com port handle.
        Me.txtStatus.Text = "COM port: " & CStr(com.OpenPort())

        ' Set the serial speed.
        If com.IsOpen Then
            ' Speed is set only after opening because its setter applies the rate to the driver
            ' only while the port is open. CInt throws on non-numeric text, shown in the status,
            ' and the enum cast accepts any number; for example "4800" becomes BPS48.
            Try
                com.Speed = CType(CInt(Me.txtBaud.Text), MSCommSDE.BaudValues)
            Catch ex As Exception
                Me.txtStatus.Text = ex.Message
            End Try
        End If

    End Sub

    Private Sub btnSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSend.Click

        ' Send data to the COM port.
        If com.IsOpen Then
            ' A CR LF pair ends each line, so "AB" goes out as four bytes.
            com.Output = Me.txtInput.Text & ChrW(13) & ChrW(10)
            Me.txtInput.Text = ""
        End If

    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick


        ' Polling on every tick stands in for a receive event; Input returns Nothing while another
        ' read is still running, and appending Nothing leaves the text unchanged.
        If com.IsOpen Then

            ' ComCF MSCom mimic Mainform thru Ring Event.
            ' Use Timer polling to mimic Ring Event.
            Me.txtOutput.Text += com.Input
            ' The DoEvents in Input can handle the close, and Application.Run then never returns
            ' under Mono, so the program ends here once the form is gone.
            If Me.IsDisposed Then End
        End If

    End Sub

    Private Sub btnRecv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRecv.Click

        If com.IsOpen Then

            ' Retrieve data from the COM port.
            Me.txtOutput.Text += com.Input
        End If

    End Sub

    Private Sub frmCommCF_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing releases the handle, so the port can be opened again later.
        If com.IsOpen Then com.ClosePort()
    End Sub

End Class
