Partial Class MapSaved
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

    End Sub

    Friend WithEvents picMap As System.Windows.Forms.PictureBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents btnUpdateMap As System.Windows.Forms.Button
    Friend WithEvents lblLat As System.Windows.Forms.Label
    Friend WithEvents lblLong As System.Windows.Forms.Label
    Friend WithEvents btnFDialog As System.Windows.Forms.Button
    Friend WithEvents dlgOpenSaved As System.Windows.Forms.OpenFileDialog
    Friend WithEvents txtReplay As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.picMap = New System.Windows.Forms.PictureBox
        Me.btnRead = New System.Windows.Forms.Button
        Me.txtReplay = New System.Windows.Forms.TextBox
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.btnUpdateMap = New System.Windows.Forms.Button
        Me.lblLat = New System.Windows.Forms.Label
        Me.lblLong = New System.Windows.Forms.Label
        Me.dlgOpenSaved = New System.Windows.Forms.OpenFileDialog
        Me.btnFDialog = New System.Windows.Forms.Button
        '
        'picMap
        '
        Me.picMap.Location = New System.Drawing.Point(16, 8)
        Me.picMap.Size = New System.Drawing.Size(200, 200)
        '
        'btnRead
        '
        Me.btnRead.Location = New System.Drawing.Point(8, 264)
        Me.btnRead.Text = "Replay:"
        '
        'txtReplay
        '
        Me.txtReplay.Location = New System.Drawing.Point(88, 264)
        Me.txtReplay.Size = New System.Drawing.Size(112, 22)
        Me.txtReplay.Text = "\Program Files\GPSBoy\disney.gps"
        '
        'btnUpdateMap
        '
        Me.btnUpdateMap.Location = New System.Drawing.Point(8, 224)
        Me.btnUpdateMap.Text = "Move Map"
        '
        'lblLat
        '
        Me.lblLat.Location = New System.Drawing.Point(8, 208)
        Me.lblLat.Size = New System.Drawing.Size(64, 16)
        Me.lblLat.Text = "40.00"
        '
        'lblLong
        '
        Me.lblLong.Location = New System.Drawing.Point(80, 208)
        Me.lblLong.Size = New System.Drawing.Size(72, 16)
        Me.lblLong.Text = "-72.00"
        '
        'btnFDialog
        '
        Me.btnFDialog.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.btnFDialog.Location = New System.Drawing.Point(208, 264)
        Me.btnFDialog.Size = New System.Drawing.Size(24, 24)
        Me.btnFDialog.Text = "..."
        '
        'MapSaved
        '
        Me.ClientSize = New System.Drawing.Size(240, 295)
        Me.Controls.Add(Me.btnFDialog)
        Me.Controls.Add(Me.lblLong)
        Me.Controls.Add(Me.lblLat)
        Me.Controls.Add(Me.btnUpdateMap)
        Me.Controls.Add(Me.txtReplay)
        Me.Controls.Add(Me.btnRead)
        Me.Controls.Add(Me.picMap)
        Me.Text = "MapSaved"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized

    End Sub

End Class
