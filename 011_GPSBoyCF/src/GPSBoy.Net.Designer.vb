Partial Class GPSBoyCF
    Inherits System.Windows.Forms.Form

   'Form overrides dispose to clean up the component list.
   Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
      MyBase.Dispose(disposing)
   End Sub

   Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
   Friend WithEvents mnuFileEmulate As System.Windows.Forms.MenuItem
   Friend WithEvents Timer1 As System.Windows.Forms.Timer
   Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
   Friend WithEvents mnuLogData As System.Windows.Forms.MenuItem
   Friend WithEvents lblBigSpeed As System.Windows.Forms.Label
   Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
   Friend WithEvents mnuCOM1 As System.Windows.Forms.MenuItem
   Friend WithEvents mnuCOM4 As System.Windows.Forms.MenuItem
   Friend WithEvents mnuCOM5 As System.Windows.Forms.MenuItem
   Friend WithEvents lstSats As System.Windows.Forms.ListBox
   Friend WithEvents mnuCOM2 As System.Windows.Forms.MenuItem
   Friend WithEvents mnuCOM3 As System.Windows.Forms.MenuItem
   Friend WithEvents picSpeed As System.Windows.Forms.PictureBox
   Friend WithEvents picSatTrack As System.Windows.Forms.PictureBox
   Friend WithEvents picCompass As System.Windows.Forms.PictureBox
    Public WithEvents txtDisplay As System.Windows.Forms.TextBox
   Friend WithEvents mnuMapSaved As System.Windows.Forms.MenuItem
   Friend WithEvents dlgOpenEmulate As System.Windows.Forms.OpenFileDialog
   Friend WithEvents dlgSaveOutput As System.Windows.Forms.SaveFileDialog
   Friend WithEvents TBar As System.Windows.Forms.ToolBar
   Friend WithEvents tbbGo As System.Windows.Forms.ToolBarButton
   Friend WithEvents tbbStop As System.Windows.Forms.ToolBarButton
   Friend WithEvents tbbOptions As System.Windows.Forms.ToolBarButton
   Friend WithEvents ImgList As System.Windows.Forms.ImageList
   Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
   Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
   Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
   Friend WithEvents mnuFileGo As System.Windows.Forms.MenuItem
   Friend WithEvents mnuFileStop As System.Windows.Forms.MenuItem
   Friend WithEvents tbbMap As System.Windows.Forms.ToolBarButton
    Public WithEvents lblTrack As System.Windows.Forms.Label
    Public WithEvents lblStatus As System.Windows.Forms.Label
    Public WithEvents lblAlt As System.Windows.Forms.Label
    Public WithEvents lblDate As System.Windows.Forms.Label
    Public WithEvents lblUTC As System.Windows.Forms.Label
    Public WithEvents lblLong As System.Windows.Forms.Label
   Public WithEvents lblLat As System.Windows.Forms.Label
   Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(GPSBoyCF))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuLogData = New System.Windows.Forms.MenuItem
        Me.mnuMapSaved = New System.Windows.Forms.MenuItem
        Me.mnuOptions = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.mnuFileGo = New System.Windows.Forms.MenuItem
        Me.mnuFileStop = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuCOM1 = New System.Windows.Forms.MenuItem
        Me.mnuCOM2 = New System.Windows.Forms.MenuItem
        Me.mnuCOM3 = New System.Windows.Forms.MenuItem
        Me.mnuCOM4 = New System.Windows.Forms.MenuItem
        Me.mnuCOM5 = New System.Windows.Forms.MenuItem
        Me.mnuFileEmulate = New System.Windows.Forms.MenuItem
        Me.txtDisplay = New System.Windows.Forms.TextBox
        Me.lblTrack = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.lblAlt = New System.Windows.Forms.Label
        Me.lblDate = New System.Windows.Forms.Label
        Me.lblUTC = New System.Windows.Forms.Label
        Me.lblLong = New System.Windows.Forms.Label
        Me.lblLat = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.lblBigSpeed = New System.Windows.Forms.Label
        Me.lstSats = New System.Windows.Forms.ListBox
        Me.picSpeed = New System.Windows.Forms.PictureBox
        Me.picSatTrack = New System.Windows.Forms.PictureBox
        Me.picCompass = New System.Windows.Forms.PictureBox
        Me.dlgOpenEmulate = New System.Windows.Forms.OpenFileDialog
        Me.dlgSaveOutput = New System.Windows.Forms.SaveFileDialog
        Me.TBar = New System.Windows.Forms.ToolBar
        Me.tbbGo = New System.Windows.Forms.ToolBarButton
        Me.tbbStop = New System.Windows.Forms.ToolBarButton
        Me.tbbOptions = New System.Windows.Forms.ToolBarButton
        Me.tbbMap = New System.Windows.Forms.ToolBarButton
        Me.ImgList = New System.Windows.Forms.ImageList
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem2)
        Me.MenuItem1.MenuItems.Add(Me.mnuLogData)
        Me.MenuItem1.MenuItems.Add(Me.mnuMapSaved)
        Me.MenuItem1.MenuItems.Add(Me.mnuOptions)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem7)
        Me.MenuItem1.MenuItems.Add(Me.mnuFileGo)
        Me.MenuItem1.MenuItems.Add(Me.mnuFileStop)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem6)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem3)
        Me.MenuItem1.Text = "File"
        Me.mnuLogData.Text = "Log Data"
        Me.mnuMapSaved.Text = "Map Saved..."
        Me.mnuOptions.Text = "Options..."
        Me.MenuItem7.Text = "-"
        Me.mnuFileGo.Text = "Go"
        Me.mnuFileStop.Text = "Stop"
        Me.MenuItem6.Text = "-"
        Me.MenuItem3.Text = "Exit"
        Me.MenuItem2.MenuItems.Add(Me.mnuCOM1)
        Me.MenuItem2.MenuItems.Add(Me.mnuCOM2)
        Me.MenuItem2.MenuItems.Add(Me.mnuCOM3)
        Me.MenuItem2.MenuItems.Add(Me.mnuCOM4)
        Me.MenuItem2.MenuItems.Add(Me.mnuCOM5)
        Me.MenuItem2.MenuItems.Add(Me.mnuFileEmulate)
        Me.MenuItem2.Text = "Port"
        Me.mnuCOM1.Checked = True
        Me.mnuCOM1.Text = "COM1:"
        Me.mnuCOM2.Text = "COM2:"
        Me.mnuCOM3.Text = "COM3:"
        Me.mnuCOM4.Text = "COM4:"
        Me.mnuCOM5.Text = "COM5:"
        Me.mnuFileEmulate.Text = "Emulate"
        Me.txtDisplay.AcceptsReturn = True
        Me.txtDisplay.BackColor = System.Drawing.SystemColors.Window
        Me.txtDisplay.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular)
        Me.txtDisplay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDisplay.Location = New System.Drawing.Point(8, 112)
        Me.txtDisplay.MaxLength = 500
        Me.txtDisplay.Multiline = True
        Me.txtDisplay.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDisplay.Size = New System.Drawing.Size(112, 40)
        Me.txtDisplay.Text = ""
        Me.lblTrack.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblTrack.Location = New System.Drawing.Point(128, 136)
        Me.lblTrack.Size = New System.Drawing.Size(56, 16)
        Me.lblTrack.Text = "Dir:"
        Me.lblStatus.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblStatus.Location = New System.Drawing.Point(8, 72)
        Me.lblStatus.Size = New System.Drawing.Size(112, 40)
        Me.lblStatus.Text = "AWAITING FIX"
        Me.lblAlt.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic)
        Me.lblAlt.Location = New System.Drawing.Point(8, 48)
        Me.lblAlt.Size = New System.Drawing.Size(72, 17)
        Me.lblAlt.Text = "Alt:"
        Me.lblDate.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic)
        Me.lblDate.Location = New System.Drawing.Point(112, 24)
        Me.lblDate.Size = New System.Drawing.Size(96, 17)
        Me.lblDate.Text = "00-00-1900"
        Me.lblUTC.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic)
        Me.lblUTC.Location = New System.Drawing.Point(112, 8)
        Me.lblUTC.Size = New System.Drawing.Size(96, 17)
        Me.lblUTC.Text = "00:00:00 GMT"
        Me.lblLong.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblLong.Location = New System.Drawing.Point(8, 24)
        Me.lblLong.Size = New System.Drawing.Size(72, 17)
        Me.lblLong.Text = "000.000W"
        Me.lblLat.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblLat.Location = New System.Drawing.Point(8, 8)
        Me.lblLat.Size = New System.Drawing.Size(72, 17)
        Me.lblLat.Text = "000.000N"
        Me.Timer1.Interval = 500
        Me.lblBigSpeed.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblBigSpeed.Location = New System.Drawing.Point(200, 136)
        Me.lblBigSpeed.Size = New System.Drawing.Size(32, 16)
        Me.lblBigSpeed.Text = "000"
        Me.lblBigSpeed.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lstSats.Location = New System.Drawing.Point(128, 48)
        Me.lstSats.Size = New System.Drawing.Size(96, 72)
        Me.picSpeed.Location = New System.Drawing.Point(216, 160)
        Me.picSpeed.Size = New System.Drawing.Size(16, 100)
        Me.picSatTrack.Image = CType(resources.GetObject("picSatTrack.Image"), System.Drawing.Image)
        Me.picSatTrack.Location = New System.Drawing.Point(8, 160)
        Me.picSatTrack.Size = New System.Drawing.Size(100, 100)
        Me.picCompass.Image = CType(resources.GetObject("picCompass.Image"), System.Drawing.Image)
        Me.picCompass.Location = New System.Drawing.Point(112, 160)
        Me.picCompass.Size = New System.Drawing.Size(100, 100)
        Me.dlgOpenEmulate.Filter = "GPS Files (*.gps)|*.gps|All Files (*.*)|*.*"
        Me.dlgOpenEmulate.InitialDirectory = "\Program Files"
        Me.dlgSaveOutput.FileName = "GPSOut.gps"
        Me.dlgSaveOutput.Filter = "GPS Files (*.gps)|*.gps|All Files (*.*)|*.*"
        Me.TBar.Buttons.Add(Me.tbbGo)
        Me.TBar.Buttons.Add(Me.tbbStop)
        Me.TBar.Buttons.Add(Me.tbbOptions)
        Me.TBar.Buttons.Add(Me.tbbMap)
        Me.TBar.ImageList = Me.ImgList
        Me.tbbGo.ImageIndex = 0
        Me.tbbStop.ImageIndex = 1
        Me.tbbOptions.ImageIndex = 2
        Me.tbbMap.ImageIndex = 3
        Me.ImgList.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.ImgList.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.ImgList.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.ImgList.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        Me.ImgList.ImageSize = New System.Drawing.Size(16, 16)
        Me.ClientSize = New System.Drawing.Size(240, 265)
        Me.Controls.Add(Me.picCompass)
        Me.Controls.Add(Me.picSatTrack)
        Me.Controls.Add(Me.picSpeed)
        Me.Controls.Add(Me.lstSats)
        Me.Controls.Add(Me.lblBigSpeed)
        Me.Controls.Add(Me.lblTrack)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblAlt)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.lblUTC)
        Me.Controls.Add(Me.lblLong)
        Me.Controls.Add(Me.lblLat)
        Me.Controls.Add(Me.txtDisplay)
        Me.Controls.Add(Me.TBar)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "GPSBoy.Net-CE"

    End Sub

End Class
