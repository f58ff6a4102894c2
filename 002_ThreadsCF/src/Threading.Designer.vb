Partial Class Threading
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub


    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSleep As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtTimer As System.Windows.Forms.TextBox
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents btnSet As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSleep = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnSet = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtTimer = New System.Windows.Forms.TextBox()
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.MenuItem1.Text = ""
        Me.btnGo.Location = New System.Drawing.Point(8, 8)
        Me.btnGo.Size = New System.Drawing.Size(72, 32)
        Me.btnGo.Text = "Go"
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 2000
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 27.75!, System.Drawing.FontStyle.Regular)
        Me.Label1.Location = New System.Drawing.Point(120, 8)
        Me.Label1.Size = New System.Drawing.Size(112, 40)
        Me.Label1.Text = "0"
        Me.txtSleep.Location = New System.Drawing.Point(88, 96)
        Me.txtSleep.Size = New System.Drawing.Size(40, 20)
        Me.txtSleep.Text = "1000"
        Me.Label2.Location = New System.Drawing.Point(32, 96)
        Me.Label2.Size = New System.Drawing.Size(56, 16)
        Me.Label2.Text = "Sleep ms:"
        Me.btnSet.Location = New System.Drawing.Point(136, 96)
        Me.btnSet.Size = New System.Drawing.Size(48, 24)
        Me.btnSet.Text = "Set"
        Me.Label3.Location = New System.Drawing.Point(32, 120)
        Me.Label3.Size = New System.Drawing.Size(56, 16)
        Me.Label3.Text = "Timer ms:"
        Me.txtTimer.Location = New System.Drawing.Point(88, 120)
        Me.txtTimer.Size = New System.Drawing.Size(40, 20)
        Me.txtTimer.Text = "1000"
        Me.ClientSize = New System.Drawing.Size(240, 270)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtTimer)
        Me.Controls.Add(Me.btnSet)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtSleep)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnGo)
        Me.Menu = Me.MainMenu1
        Me.Text = "Threading Demo"

    End Sub

#End Region

End Class
