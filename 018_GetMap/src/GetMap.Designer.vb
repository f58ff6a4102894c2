Partial Class GetMap
    Inherits System.Windows.Forms.Form

    Friend WithEvents picMap As System.Windows.Forms.PictureBox
    Friend WithEvents btnGet As System.Windows.Forms.Button

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents txtLat As System.Windows.Forms.TextBox
    Friend WithEvents txtIP As System.Windows.Forms.Label
    Friend WithEvents txtLong As System.Windows.Forms.TextBox
    Friend WithEvents txtScale As System.Windows.Forms.TextBox
    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.picMap = New System.Windows.Forms.PictureBox
        Me.txtLat = New System.Windows.Forms.TextBox
        Me.txtScale = New System.Windows.Forms.TextBox
        Me.txtLong = New System.Windows.Forms.TextBox
        Me.btnGet = New System.Windows.Forms.Button
        Me.txtIP = New System.Windows.Forms.Label
        '
        'picMap
        '
        Me.picMap.Location = New System.Drawing.Point(16, 8)
        Me.picMap.Size = New System.Drawing.Size(200, 200)
        '
        'txtLat
        '
        Me.txtLat.Location = New System.Drawing.Point(8, 208)
        Me.txtLat.Text = "40.00"
        '
        'txtScale
        '
        Me.txtScale.Location = New System.Drawing.Point(112, 208)
        Me.txtScale.Size = New System.Drawing.Size(72, 20)
        Me.txtScale.Text = "0.0400"
        '
        'txtLong
        '
        Me.txtLong.Location = New System.Drawing.Point(8, 232)
        Me.txtLong.Text = "-72.00"
        '
        'btnGet
        '
        Me.btnGet.Location = New System.Drawing.Point(112, 232)
        Me.btnGet.Text = "Get"
        '
        'txtIP
        '
        Me.txtIP.Location = New System.Drawing.Point(8, 256)
        Me.txtIP.Text = "0.0.0.0"
        '
        'GetMap
        '
        Me.ClientSize = New System.Drawing.Size(240, 270)
        Me.Controls.Add(Me.txtIP)
        Me.Controls.Add(Me.btnGet)
        Me.Controls.Add(Me.txtLong)
        Me.Controls.Add(Me.txtScale)
        Me.Controls.Add(Me.txtLat)
        Me.Controls.Add(Me.picMap)
        Me.Menu = Me.MainMenu1
        Me.Text = "Get Tiger Map"

    End Sub

End Class
