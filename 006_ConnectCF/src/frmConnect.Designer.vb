Partial Public Class frmConnect
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)
		
	End Sub
	
	Friend WithEvents btnConnect As System.Windows.Forms.Button
	Friend WithEvents txtIPAddr As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents txtPing As System.Windows.Forms.Label
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents txtGet As System.Windows.Forms.Label
	Friend WithEvents txtPath As System.Windows.Forms.Label
	Friend WithEvents picGet As System.Windows.Forms.PictureBox
	Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
	
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
		Me.MainMenu1 = New System.Windows.Forms.MainMenu
		Me.btnConnect = New System.Windows.Forms.Button
		Me.txtIPAddr = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.txtPing = New System.Windows.Forms.Label
		Me.Label4 = New System.Windows.Forms.Label
		Me.Label5 = New System.Windows.Forms.Label
		Me.txtGet = New System.Windows.Forms.Label
		Me.picGet = New System.Windows.Forms.PictureBox
		Me.txtPath = New System.Windows.Forms.Label
		'
		'btnConnect
		'
		Me.btnConnect.Location = New System.Drawing.Point(152, 8)
		Me.btnConnect.Text = "Connect"
		'
		'txtIPAddr
		'
		Me.txtIPAddr.ForeColor = System.Drawing.Color.Red
		Me.txtIPAddr.Location = New System.Drawing.Point(112, 40)
		Me.txtIPAddr.Text = "0.0.0.0"
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(8, 64)
		Me.Label2.Text = "Ping MS:"
		Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'txtPing
		'
		Me.txtPing.ForeColor = System.Drawing.Color.Red
		Me.txtPing.Location = New System.Drawing.Point(112, 64)
		Me.txtPing.Text = "---"
		'
		'Label4
		'
		Me.Label4.Location = New System.Drawing.Point(8, 40)
		Me.Label4.Text = "IP Addr:"
		Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label5
		'
		Me.Label5.Location = New System.Drawing.Point(8, 88)
		Me.Label5.Text = "Get Map:"
		Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'txtGet
		'
		Me.txtGet.ForeColor = System.Drawing.Color.Red
		Me.txtGet.Location = New System.Drawing.Point(112, 88)
		Me.txtGet.Text = "---"
		'
		'picGet
		'
		Me.picGet.Location = New System.Drawing.Point(8, 128)
		Me.picGet.Size = New System.Drawing.Size(216, 120)
		'
		'txtPath
		'
		Me.txtPath.ForeColor = System.Drawing.Color.LimeGreen
		Me.txtPath.Location = New System.Drawing.Point(8, 8)
		Me.txtPath.Size = New System.Drawing.Size(136, 20)
		'
		'frmConnect
		'
		Me.Controls.Add(Me.txtPath)
		Me.Controls.Add(Me.picGet)
		Me.Controls.Add(Me.txtGet)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.txtPing)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.txtIPAddr)
		Me.Controls.Add(Me.btnConnect)
		Me.Menu = Me.MainMenu1
		Me.Text = "Connect-CF"

	End Sub

End Class
