Imports System.Windows.Forms

Partial Class frmCommCF
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents cmbCOM As System.Windows.Forms.ComboBox
    Friend WithEvents txtOutput As System.Windows.Forms.TextBox
    Friend WithEvents txtInput As System.Windows.Forms.TextBox
    Friend WithEvents txtStatus As System.Windows.Forms.Label
    Friend WithEvents btnSend As System.Windows.Forms.Button
#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnRecv As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtBaud As System.Windows.Forms.TextBox
    Private Sub InitializeComponent()
        Me.btnOpen = New System.Windows.Forms.Button
        Me.cmbCOM = New System.Windows.Forms.ComboBox
        Me.txtOutput = New System.Windows.Forms.TextBox
        Me.txtInput = New System.Windows.Forms.TextBox
        Me.txtStatus = New System.Windows.Forms.Label
        Me.btnSend = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.Timer1.Enabled = True
        Me.btnRecv = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtBaud = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(16, 16)
        Me.btnOpen.Size = New System.Drawing.Size(56, 22)
        Me.btnOpen.Text = "Open"
        '
        'cmbCOM
        '
        Me.cmbCOM.DisplayMember = "4"
        Me.cmbCOM.Items.Add("COM1")
        Me.cmbCOM.Items.Add("COM2")
        Me.cmbCOM.Items.Add("COM3")
        Me.cmbCOM.Items.Add("COM4")
        Me.cmbCOM.Items.Add("COM5")
        Me.cmbCOM.Items.Add("COM6")
        Me.cmbCOM.Location = New System.Drawing.Point(80, 16)
        '
        'txtOutput
        '
        Me.txtOutput.Location = New System.Drawing.Point(8, 80)
        Me.txtOutput.Multiline = True
        Me.txtOutput.Size = New System.Drawing.Size(216, 80)
        Me.txtOutput.Text = ""
        '
        'txtInput
        '
        Me.txtInput.Location = New System.Drawing.Point(16, 48)
        Me.txtInput.Size = New System.Drawing.Size(160, 22)
        Me.txtInput.Text = ""
        '
        'txtStatus
        '
        Me.txtStatus.ForeColor = System.Drawing.Color.Red
        Me.txtStatus.Location = New System.Drawing.Point(8, 168)
        Me.txtStatus.Size = New System.Drawing.Size(152, 20)
        Me.txtStatus.Text = "(status)"
        '
        'btnSend
        '
        Me.btnSend.Location = New System.Drawing.Point(176, 48)
        Me.btnSend.Size = New System.Drawing.Size(48, 22)
        Me.btnSend.Text = "Send"
        '
        'btnRecv
        '
        Me.btnRecv.Location = New System.Drawing.Point(176, 168)
        Me.btnRecv.Size = New System.Drawing.Size(48, 20)
        Me.btnRecv.Text = "Recv"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label1.Location = New System.Drawing.Point(80, 0)
        Me.Label1.Size = New System.Drawing.Size(56, 16)
        Me.Label1.Text = "Port"
        '
        'txtBaud
        '
        Me.txtBaud.Location = New System.Drawing.Point(184, 16)
        Me.txtBaud.Size = New System.Drawing.Size(40, 22)
        Me.txtBaud.Text = "4800"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label2.Location = New System.Drawing.Point(184, 0)
        Me.Label2.Size = New System.Drawing.Size(40, 16)
        Me.Label2.Text = "Speed"
        '
        'frmCommCF
        '
        Me.ClientSize = New System.Drawing.Size(240, 248)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtBaud)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnRecv)
        Me.Controls.Add(Me.btnSend)
        Me.Controls.Add(Me.txtStatus)
        Me.Controls.Add(Me.txtInput)
        Me.Controls.Add(Me.txtOutput)
        Me.Controls.Add(Me.cmbCOM)
        Me.Controls.Add(Me.btnOpen)
        Me.Text = "Comm-CF"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized

    End Sub

#End Region

End Class
