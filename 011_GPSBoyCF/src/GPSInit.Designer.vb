Partial Class GPSInit
    Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents txtLat As System.Windows.Forms.Label
    Friend WithEvents txtLng As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents lbxStates As System.Windows.Forms.ListBox
    Friend WithEvents lbxTowns As System.Windows.Forms.ListBox

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.lbxStates = New System.Windows.Forms.ListBox
        Me.lbxTowns = New System.Windows.Forms.ListBox
        Me.txtLat = New System.Windows.Forms.Label
        Me.txtLng = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnApply = New System.Windows.Forms.Button
        '
        'lbxStates
        '
        Me.lbxStates.Location = New System.Drawing.Point(16, 32)
        Me.lbxStates.Size = New System.Drawing.Size(100, 128)
        '
        'lbxTowns
        '
        Me.lbxTowns.Location = New System.Drawing.Point(120, 32)
        Me.lbxTowns.Size = New System.Drawing.Size(100, 128)
        '
        'txtLat
        '
        Me.txtLat.Location = New System.Drawing.Point(8, 160)
        Me.txtLat.Text = "Lat"
        '
        'txtLng
        '
        Me.txtLng.Location = New System.Drawing.Point(112, 160)
        Me.txtLng.Text = "Lng"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(8, 200)
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(8, 248)
        Me.btnCancel.Text = "Cancel"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.txtLat)
        Me.Panel1.Controls.Add(Me.txtLng)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Size = New System.Drawing.Size(224, 184)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Text = "Location:"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(128, 200)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Size = New System.Drawing.Size(40, 20)
        Me.NumericUpDown1.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(96, 200)
        Me.Label2.Size = New System.Drawing.Size(32, 16)
        Me.Label2.Text = "COM"
        '
        'btnApply
        '
        Me.btnApply.Location = New System.Drawing.Point(8, 224)
        Me.btnApply.Text = "Apply"
        '
        'GPSInit
        '
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lbxTowns)
        Me.Controls.Add(Me.lbxStates)
        Me.Controls.Add(Me.Panel1)
        Me.Menu = Me.MainMenu1
        Me.Text = "GPS Initialization"

    End Sub

End Class
